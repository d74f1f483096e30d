/*
 * Narrows the supplementary-item grid to rows whose AppendRationcode, Spell or Name matches the
 * keyword, by setting the RowFilter of the DataTable bound to m_GridAppend. A blank keyword leaves
 * an empty filter, so every row shows again. ShowBig0 is not used.
 */
using System;
using System.Text;
using System.Windows.Forms;
using VbLibrary;
using Business.Dialog.DlgInsertDetail;
using System.Data;

namespace  WaterCost.Ixtator.Dialog.DlgInsertDetail
{
    public partial class AppendSelect : PageBaseWithFilter
    {
        public BaseGrid m_GridAppend;
        StringBuilder m_Filter = new StringBuilder();

    

        public override void FilterGrid(String keyWord, bool ShowBig0, bool SoSoFind)
        {
            base.FilterGrid(keyWord, ShowBig0, SoSoFind);         
            BaseGrid grid = m_GridAppend;

            m_Filter.Length = 0;

            if (keyWord.Trim().Length > 0)
            {
                String KeyWord2 = keyWord.Trim();
                KeyWord2 = KeyWord2.Replace("%", "").Replace("'", "");
                // The keyword has % and quotes removed, and each *, [ or ] is wrapped in brackets
                // so it matches literally. For example, " a*b " with SoSoFind becomes "%a[*]b%",
                // which matches anywhere in the text; without SoSoFind it matches only the whole
                // value.
                KeyWord2 = System.Text.RegularExpressions.Regex.Replace(KeyWord2, @"[\*\[\]]", "[$0]");
                if (SoSoFind)
                    KeyWord2 = "%" + KeyWord2 + "%";
                m_Filter.Append(
                    " ( AppendRationcode LIKE '" + KeyWord2 + "'"
                     + " OR Spell LIKE '" + KeyWord2 + "'"
                     + " OR Name LIKE '" + KeyWord2 + "')");
            }
            DataTable dtSource= (DataTable)(object)m_GridAppend.DataSource;
            dtSource.DefaultView.RowFilter = m_Filter.ToString();
        }
    }
}
