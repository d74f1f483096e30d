/*
 * Imports one record by running an insert command first and, only when it throws, falling back to
 * a replace or new-ID command, chosen by ImportOption or by the user in a dialog. The result is an
 * ImportAction code, 0 when no command ran, or -1 when the fallback itself fails. ImportOption is
 * passed by ref so a dialog answer with Always ticked becomes the option for later calls.
 */
using System;
using System.Data.SqlClient;

namespace Business.Function
{    
    /// <summary>
    /// Result codes of ImportRecord; these differ from ImportOption's scale, where 3 means Replace,
    /// while here 3 means Insert.
    /// </summary>
    public class ImportAction
    {
        public static readonly int Replace      = 1;
        public static readonly int New          = 2;
        public static readonly int Insert       = 3;
        public static readonly int Skip         = 4;
    }

    public class ImportExportFunction
    {
        /// <summary>
        /// The private constructor leaves only the static methods in use.
        /// </summary>
        private ImportExportFunction()
        {
        }

        /// <summary>
        /// Parmater:[ImportOption]0:Skip All / 1:Ask User / 2:Insert New ID All / 3:Replace All
        /// </summary>
        public static int ImportRecord(SqlCommand InsertCmd, SqlCommand ReplaceCmd, SqlCommand NewCmd, ref int ImportOption)
        {
            // Same import, with the command's scalar result discarded.
            object outParameters = null;
            return ImportRecord(InsertCmd, ReplaceCmd, NewCmd, ref ImportOption, ref outParameters);
        }

        /// <summary>
        /// Parmater:[ImportOption]0:Skip All / 1:Ask User / 2:Insert New ID All / 3:Replace All
        /// </summary>
        public static int ImportRecord(SqlCommand InsertCmd, SqlCommand ReplaceCmd, SqlCommand NewCmd, ref int ImportOption, ref object outParameters)
        {
            // Stays 0 when no command succeeds without error, e.g. option 3 with a null ReplaceCmd
            // after a failed insert.
            int IsAction = 0;
            bool fAlways = false;
            int RealOption = -1;
            // Options 2 and 3 preselect the fallback; options 0 and 1 leave RealOption at -1 until
            // the dialog sets it.
            if (ImportOption == 2) RealOption = ImportAction.New;//強制(全部)取新代號
            if (ImportOption == 3) RealOption = ImportAction.Replace; //強制(全部)取代
           

            //嘗試新增記錄
            try
            {
                // Any exception from the insert, not only a key clash, leads to the fallback path;
                // success returns 3 whatever the option.
                outParameters = InsertCmd.ExecuteScalar();
                IsAction = ImportAction.Insert;
            }
            catch (Exception)
            {
                try
                {
                    //新增記錄失敗
                    if (ImportOption == 0) //Insert Skip
                        return ImportAction.Skip;

                    else if (ImportOption == 1 && fAlways == false) //Ask User
                    {
                        //跳出選擇視窗，讓使用者選擇
                        Dialog.Special.ImportErrorAction dlg = new Dialog.Special.ImportErrorAction();
                        // TopMost keeps the choice dialog above the other windows while it waits
                        // for an answer.
                        dlg.TopMost = true;
                        dlg.ShowDialog();

                        fAlways = dlg.Always;

                        // Result -1 or 1 skips the record; with Always ticked, later clashes
                        // are skipped without asking.
                        if ((dlg.Result == -1) || (dlg.Result == 1))
                        {
                            // Example: Result 1 with Always ticked sets ImportOption to 0, so the
                            // next call skips without showing the dialog.
                            if (fAlways) ImportOption = 0;
                            return ImportAction.Skip;
                        }

                        else if (dlg.Result == 2)//Replace  //覆寫
                        {
                            if (fAlways) ImportOption = 3;
                            RealOption = ImportAction.Replace;
                        }

                        else if (dlg.Result == 3) //New Id Record
                        {
                            if (fAlways) ImportOption = 2;
                            RealOption = ImportAction.New;
                        }
                    }



                    // A chosen command that is null is passed over, and the method returns 0.
                    if ((RealOption == ImportAction.Replace) && (ReplaceCmd != null))
                    {
                        outParameters = ReplaceCmd.ExecuteScalar();
                        IsAction = ImportAction.Replace;
                    }
                    else if ((RealOption == ImportAction.New) && (NewCmd != null))
                    {
                        // Like the other commands, this stores the scalar the command returns.
                        outParameters = NewCmd.ExecuteScalar();
                        IsAction = ImportAction.New;
                    }

                }
                catch (Exception)
                {
                    // An exception from the dialog or from the replace or new command gives -1, a
                    // value outside ImportAction's codes, and outParameters keeps whatever it held
                    // before.
                    return -1;
                }
                finally
                {
                }
            }
            

            return IsAction;
        }


    }
}
