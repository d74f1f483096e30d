/*
 * Filters the mix-ratio grid by keyword across GljCode, Name and Spell, and can also limit it to
 * priced rows. It writes the result into the RowFilter of the DataTable behind m_GridAssort. The
 * keyword is cleaned exactly as in the supplementary page, and nothing happens while the grid is
 * null.
 */
using System;
using System.Text;
using System.Windows.Forms;
using VbLibrary;
using Business.Dialog.DlgInsertDetail;
using System.Data;

namespace  WaterCost.Ixtator.Dialog.DlgInsertDetail
{
    public partial class AssortSelect : PageBaseWithFilter
    {
        public BaseGrid m_GridAssort;
        StringBuilder m_Filter = new StringBuilder();
   
        
        public override void FilterGrid(String keyWord, bool ShowBig0, bool SoSoFind)
        {
            base.FilterGrid(keyWord, ShowBig0, SoSoFind);

            BaseGrid grid = m_GridAssort;
            if (grid == null)
                return;
            String priceWhere = "(Price>0) ";
            
            m_Filter.Length = 0;
            if (keyWord.Trim().Length > 0)
            {
                String KeyWord2 = keyWord.Trim();
                KeyWord2 = KeyWord2.Replace("%", "").Replace("'", "");
                KeyWord2 = System.Text.RegularExpressions.Regex.Replace(KeyWord2, @"[\*\[\]]", "[$0]");
                if (SoSoFind)
                    KeyWord2 = "%" + KeyWord2 + "%";
                m_Filter.Append(
                    " ( GljCode LIKE '" + KeyWord2 + "'"
                     + " OR Name LIKE '" + KeyWord2 + "'"
                     + " OR Spell LIKE '" + KeyWord2 + "')");
            }

            DataTable dtSource=(DataTable)(object)m_GridAssort.DataSource ;
            // ShowBig0 joins the price condition with AND. For example, with keyword "ab" and
            // SoSoFind the filter is "(Price>0)  AND  ( GljCode LIKE '%ab%' ...)". With no keyword
            // it is only "(Price>0) ". With ShowBig0 off, an empty keyword clears the filter.
            if ( ShowBig0)
            {
                if (m_Filter.Length> 0)
                    dtSource.DefaultView.RowFilter = priceWhere+" AND "+ m_Filter.ToString();
                else
                    dtSource.DefaultView.RowFilter = priceWhere ;
            }
            else
                dtSource.DefaultView.RowFilter = m_Filter.ToString();


        }

    }
}
