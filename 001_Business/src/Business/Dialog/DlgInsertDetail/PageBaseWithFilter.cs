/*
 * Base page that does no filtering itself; subclasses override FilterGrid to narrow their grid.
 */
using System;
using System.Windows.Forms;
using WaterCost.Ixtator.PageControls;

namespace Business.Dialog.DlgInsertDetail
{
    public partial class PageBaseWithFilter : PageControlBase
    {


        public virtual void FilterGrid(String keyWord, bool ShowBig0, bool SoSoFind)
        {
        }
    }
}
