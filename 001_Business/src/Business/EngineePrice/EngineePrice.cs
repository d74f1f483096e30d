/*
 * Data-access class that only sets a nine-column grid caption and inherits everything else from
 * PrjDataAccess.
 */
using System.Data.SqlClient;
using C1.Win.C1FlexGrid;
using WaterCost.Ixtator;
using Business.Function;

namespace Business.EngineePrice
{
    public class EngineePrice : PrjDataAccess
    {
        public EngineePrice()
        {
            GridCaption="Id|编号|名称及规格|单位|数量|单价|合价|Custom|GljSort";
        }

    }
}
