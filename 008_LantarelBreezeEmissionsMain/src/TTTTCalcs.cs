/*
 * Hourly CO2 mass and gross load energy helpers. Each has an overload whose out flag is true only
 * when both inputs were given, and a missing operating time counts as zero.
 */
using System.Collections.Generic;
using Lantarel.Common.General;

namespace Lantarel.Breeze.EmissionsMain
{
    public static class TTTTCalcs     
    {

        public static decimal? CalculateHourlyCO2kg(decimal? co2MassRateTonPerHrUnadj, decimal? optime)
        {
            bool inputsAreValid;
            return CalculateHourlyCO2kg(co2MassRateTonPerHrUnadj, optime, out inputsAreValid);
        }
        /// <summary>
        /// Returns null only when the rate is null; a null optime gives 0 kg with the flag false.
        /// For example, 2 tons/hr × 909.1 × 0.5 hr = 909.1 kg.
        /// </summary>
        public static decimal? CalculateHourlyCO2kg(decimal? co2MassRateTonPerHrUnadj, decimal? optime, out bool inputsAreValid)
        {
            decimal? co2MassEmissionKg = null;
            if (co2MassRateTonPerHrUnadj is not null)
            {
                // [kg] = [tons/hr] * [909.1 kg/ton] * [hr]

                co2MassEmissionKg = co2MassRateTonPerHrUnadj
                                  * 909.1M
                                  * optime.GetValueOrDefault();
            }

            inputsAreValid = ( (co2MassRateTonPerHrUnadj is not null)
                            && (optime is not null) );
            return co2MassEmissionKg;
        }

        public static decimal? CalculateHourlyMWh(decimal? unitLoadMW, decimal? optime)
        {
            bool inputsAreValid;
            return CalculateHourlyMWh(unitLoadMW, optime, out inputsAreValid);
        }

        /// <summary>
        /// Never returns null, because null inputs count as 0; for example, 150 MW × 0.25 hr = 37.5
        /// MWh, and a null load gives 0 with the flag false.
        /// </summary>
        public static decimal? CalculateHourlyMWh(decimal? unitLoadMW, decimal? optime, out bool inputsAreValid)
        {
            inputsAreValid = ((unitLoadMW is not null) && (optime is not null));
            return unitLoadMW.GetValueOrDefault() * optime.GetValueOrDefault();
        }
    }
}
