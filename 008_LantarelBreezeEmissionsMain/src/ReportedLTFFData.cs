/*
 * A long-term fuel flow record extended with a lookup key, a fuel type and flags that mark the
 * flow or calorific value invalid. AssembleKey builds "rptltff:", then the ORIS padded to six
 * digits, the upper-cased trimmed unit id, the upper-cased period and the fuel type unchanged,
 * separated by dots. The default period becomes "Q". For example, ORIS 1234, unit " cs1 ", the
 * default period and "GAS" give "rptltff:001234.CS1.Q.GAS".
 */
using Lantarel.Breeze.JsonEmissions;
using System;
using System.Text;

namespace Lantarel.Breeze.EmissionsMain
{
    internal class ReportedLTFFData : LongTermFuelFlow
    {
        public string Key { get; set; }
        public string FuelType { get; set; }
        public bool LongTermFuelFlowValueInvalid { get; set; }
        public bool GrossCalorificValueInvalid { get; set; }


        public static string AssembleKey(int oris, string uspID, FuelPeriodCodeType fuelPeriod, string fuelType)
        {
            var sb = new StringBuilder(30);
            var fuelPeriodType = fuelPeriod.ToString().ToUpper();
            if (string.IsNullOrWhiteSpace(fuelPeriodType) || fuelPeriod == default(FuelPeriodCodeType))
            {
                fuelPeriodType = "Q";
            }

            sb.Append("rptltff:");
            sb.Append(oris.ToString("000000"));
            sb.Append('.');
            sb.Append(uspID.ToUpper().Trim());
            sb.Append('.');
            sb.Append(fuelPeriodType);
            sb.Append('.');
            sb.Append(fuelType);
            return sb.ToString();
        }
    }
}
