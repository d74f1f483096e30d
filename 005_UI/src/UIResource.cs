/*
 * Loads the program's toolbar and menu images from a file-based resource set and offers them by
 * name or as one shared ImageList. UIResourceIndex holds integer positions that line up with the
 * order of UIResource.ImgName, so UIResourceIndex.Copy (4) selects the image built from
 * ImgName[4], "Copy.bmp". The ImageList getter walks ImgName once, fetches each entry through the
 * shared Resource instance's indexer, turns icons into bitmaps and caches the finished list.
 * Reordering or inserting names in ImgName shifts every later image, so UIResourceIndex must be
 * changed in step.
 */
using System;
using System.Drawing ;

using System.Resources ;
using System.Windows.Forms;


namespace UI 
{
    /// <summary>
    /// Positions into UIResource.ImageList, running from 0 to 75 without gaps, each equal to the
    /// position of the matching file name in ImgName.
    /// </summary>
    public class UIResourceIndex 
    {
        public static int Assort = 0;
        public static int Chapter = 1;
        public static int ComputeAll = 2;
        public static int ComputeOne = 3;
        public static int Copy = 4;
        public static int Delete = 5;
        public static int DeleteNode = 6;
        public static int DlgTital = 7;
        public static int DragLock = 8;
        public static int EditCell = 9;
        public static int EditGG = 10;
        public static int Excel = 11;
        public static int Exit = 12;
        public static int ExportToFile = 13;
        public static int Fee = 14;
        public static int FetchFee = 15;
        public static int Filter = 16;
        public static int Hand = 17;
        public static int help = 18;
        public static int ImportFromFile = 19;
        public static int ImportFromOther = 20;
        public static int ImportRation = 21;
        public static int Insert = 22;
        public static int InsertSlib = 23;
        public static int InsertSlib_First = 24;
        public static int InsertSub = 25;
        public static int InsertSub_First = 26;
        public static int ItemProperty = 27;
        public static int Kiyun1 = 28;
        public static int KiYun2 = 29;
        public static int List = 30;
        public static int Lock = 31;
        public static int Log = 32;
        public static int Machine = 33;
        public static int MachTreeId = 34;
        public static int Manual = 35;
        public static int ManualNew = 36;
        public static int MatchFee = 37;
        public static int Material = 38;
        public static int MoveDown = 39;
        public static int MoveLeft = 40;
        public static int MoveRight = 41;
        public static int MoveUp = 42;
        public static int New = 43;
        public static int NewRation = 44;
        public static int OneNum = 45;
        public static int Open = 46;
        public static int OpenCell = 47;
        public static int Option = 48;
        public static int PageSetup = 49;
        public static int Paste = 50;
        public static int Preview = 51;
        public static int RedDownTh = 52;
        public static int Refresh = 53;
        public static int Replace = 54;
        public static int ReportOption = 55;
        public static int Save = 56;
        public static int SaveAs = 57;
        public static int Semi = 58;
        public static int ShowHideLeft = 59;
        public static int Sum = 60;
        public static int test = 61;
        public static int Tree = 62;
        public static int UnSort = 63;
        public static int zz_icon000 = 64;
        public static int zz_icon3 = 65;
        public static int zz_icon5 = 66;
        public static int zz_icon6 = 67;
        public static int zz_icon7 = 68;
        public static int zz_icon8 = 69;
        public static int zz_icon2 = 70;
        public static int downarrow=71;
        public static int uparrow = 72;
        public static int Question = 73;
        public static int Install = 74;
        public static int Drive = 75;
        
    }



    public class UIResource 
    {
 
        /// <summary>
        /// Looks up a resource by name and returns it untyped, so callers cast it to Bitmap, Icon
        /// or whatever the entry holds.
        /// </summary>
        public object this [string  ItemName]
        {
            get
            {
                 // Surrounding whitespace is trimmed, so " Copy.bmp " finds Copy.bmp; a name
                 // absent from the resource set gives null from GetObject, and a null name throws
                 // on Trim.
                 return    m_ResourceManager.GetObject(ItemName.Trim());
            }
        }


        /// <summary>
        /// Order matters: element i becomes image i in ImageList and must match the UIResourceIndex
        /// field whose value is i, for example index 52 pairs RedDownTh with "RedDownTh.ico".
        /// </summary>
        public static string[] ImgName = new string[] { "Assort.bmp", "Chapter.bmp", "ComputeAll.bmp", "ComputeOne.bmp", "Copy.bmp", "Delete.bmp", "DeleteNode.bmp", "DlgTital.bmp", "DragLock.bmp", "EditCell.bmp", "EditGG.bmp", "Excel.bmp", "Exit.bmp", "ExportToFile.bmp", "Fee.bmp", "FetchFee.bmp", "Filter.bmp", "Hand.bmp", "help.bmp", "ImportFromFile.bmp", "ImportFromOther.bmp", "ImportRation.bmp", "Insert.bmp", "InsertSlib.bmp", "InsertSlib_First.bmp", "InsertSub.bmp", "InsertSub_First.bmp", "ItemProperty.bmp", "Kiyun1.ico", "KiYun2.ico", "List.bmp", "Lock.ico", "Log.bmp", "Machine.bmp", "MachTreeId.bmp", "Manual.bmp", "ManualNew.bmp", "MatchFee.bmp", "Material.bmp", "MoveDown.bmp", "MoveLeft.bmp", "MoveRight.bmp", "MoveUp.bmp", "New.bmp", "NewRation.bmp", "OneNum.bmp", "Open.bmp", "OpenCell.bmp", "Option.bmp", "PageSetup.bmp", "Paste.bmp", "Preview.bmp", "RedDownTh.ico", "Refresh.bmp", "Replace.bmp", "ReportOption.bmp", "Save.bmp", "SaveAs.bmp", "Semi.bmp", "ShowHideLeft.bmp", "Sum.bmp", "test.bmp", "Tree.bmp", "UnSort.bmp", "zz_icon000.ico", "zz_icon3.ico", "zz_icon5.ico", "zz_icon6.ico", "zz_icon7.ico", "zz_icon8.ico", "zz-icon2.ico", "downarrow.bmp", "uparrow.bmp", "Question.bmp", "install.gif","Drive.ico" };
        /// <summary>
        /// 图片列表
        /// </summary>
        private static ImageList _ImageList = null;
        /// <summary>
        /// Built on first access and reused afterwards, so every caller shares the same ImageList
        /// object.
        /// </summary>
        public static ImageList ImageList
        {
            get
            {
                // Later calls return the cached list without touching the resource file again.
                if (_ImageList != null)
                    return _ImageList;

                _ImageList = new System.Windows.Forms.ImageList();

                //获取图片
                for (int i = 0; i < ImgName.Length; i++)
                {
                    // Goes through the shared Resource instance so all lookups use the one
                    // ResourceManager.
                    object o = Resource[ImgName[i].Trim()];

                    // Icon does not derive from Image, so icon entries are converted with ToBitmap
                    // before the cast below; bitmap and gif entries pass through unchanged.
                    if (o is System.Drawing.Icon)
                        o = ((System.Drawing.Icon)o).ToBitmap();

                    // Adding in loop order keeps each image's position equal to its ImgName
                    // position.
                    _ImageList.Images.Add((System.Drawing.Image)o);
                }

                // The list is now filled, one image per ImgName entry.
                return _ImageList;
            }
        }

 

        /// <summary>
        /// 构造函数
        /// </summary>
        private UIResource( )
        { 
         }

        /// <summary>
        /// 访问公共自定义资源的实例
        /// </summary>
        public static UIResource Resource=new UIResource();



        /// <summary>
        /// 资源管理器：程序目录下的 image.resources
        /// </summary>
        public static ResourceManager m_ResourceManager=ResourceManager.CreateFileBasedResourceManager("image", Application.StartupPath, null);


    }
}
