/*
 * An in-process clipboard kept in static fields: the module, clipboard format, object type and
 * data of the last copy. Copying from a grid records that grid's format and module, clears the
 * stored data, disables paste on every grid of that module, lets the grid's data access fill the
 * data, then re-enables paste on the copying grid alone. Paste from a grid goes ahead only when
 * format, module, object type and non-null data all match, and hands the data over as a DataSet.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using Business;
using Business.Static;
using System.Windows.Forms;
using System.Data;

using WaterCost.Ixtator;

namespace Business.Function
{
    #region ClipboardFunction
    public class ClipboardFunction
    {
        /// <summary>
        /// Stores the four values exactly as given and leaves every grid's paste command as it is;
        /// a later grid Paste casts the data to DataSet once the object type is DataSet.
        /// </summary>
        public static void Copy(PrjModule module, 
            ClipBoardFormatEnum cFormat, ClipBoardObjectTypeEnum tFormat, object data)
        {
            ClipboardFunction.TheModule = module;
            ClipboardFunction.TheClipFormat = cFormat;
            ClipboardFunction.TheTypeFormat = tFormat;
            ClipboardFunction.TheData = data;
        }

        public static void Copy(WaterCost.Ixtator.BaseGrid grid)
        {
            if (!grid.IsSelectionValid()) return;

            ClipboardFunction.TheClipFormat = grid.TheClipFormatFormatEnum;
            ClipboardFunction.TheModule = grid.PrjDataAccess.TheModule;
            ClipboardFunction.TheTypeFormat = ClipBoardObjectTypeEnum.DataSet;
            // TheModule already holds the grid's module here, so the disable step works on that
            // module's grids; clearing the data first means nothing from an earlier copy is left
            // if CopyTo adds nothing.
            ClipboardFunction.TheData = null;
            DisableAllPasteCommand();

            grid.PrjDataAccess.CopyTo(ref ClipboardFunction.TheData);
            
            // Only the source grid gets paste back, so the other grids of the module stay disabled
            // after a copy.
            grid.UIElement.COMM_PASTE.Enabled = true;           
        }

        public static void Paste(WaterCost.Ixtator.BaseGrid grid)
        {
            // Each mismatch returns silently, so a paste into a grid of another format or module
            // simply does nothing.
            if (grid.TheClipFormatFormatEnum != ClipboardFunction.TheClipFormat) return;
            if (TheData == null) return;
            if (!grid.PrjDataAccess.TheModule.Equals(ClipboardFunction.TheModule)) return;
            if (!ClipboardFunction.TheTypeFormat.Equals(ClipBoardObjectTypeEnum.DataSet)) return;

            grid.PrjDataAccess.PasteFrom((System.Data.DataSet)ClipboardFunction.TheData);
        }

        private static void DisableAllPasteCommand()
        {
            if (ClipboardFunction.TheModule == null) return;

            foreach (PrjDataAccess  acc in ClipboardFunction.TheModule.TheDataAccessList)
            {
                try
                {
                    // A grid whose paste command cannot be reached is skipped, so the loop still
                    // reaches the remaining data accesses.
                    acc.TheGrid.UIElement.COMM_PASTE.Enabled = false;
                }
                catch (Exception)
                {
                }
            }
        }

        #region Data
        public static PrjModule TheModule = null;
        public static ClipBoardFormatEnum TheClipFormat = ClipBoardFormatEnum.None;
        public static ClipBoardObjectTypeEnum TheTypeFormat = ClipBoardObjectTypeEnum.DataSet;
        public static object TheData = null;
        #endregion        
    }
    #endregion
}
