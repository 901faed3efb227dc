using System;

namespace Braretix.Emulator.Device.ControlEngine.StackBased.Instructions
{
    /// <summary>
    /// Functions relating to psychrometrics.
    /// </summary>
    public static class Psychrometric
    {
        /// <summary>
        /// The minimum temperature.
        /// </summary>
        const float MinimumTemperature = 0.0f;
        /// <summary>
        /// The maximum temperature.
        /// </summary>
        const float MaximumTemperature = 60.0f;

        /// <summary>
        /// The minimum relative humidity.
        /// </summary>
        const float MinimumRelativeHumidity = 0.0f;
        /// <summary>
        /// The maximum relative humidity.
        /// </summary>
        const float MaximumRelativeHumidity = 100.0f;

        /// <summary>
        /// The minimum pressure.
        /// </summary>
        const float MinimumPressure = 87.0f;
        /// <summary>
        /// The maximum pressure.
        /// </summary>
        const float MaximumPressure = 108.63f;

        /// <summary>
        /// The minimum enthalpy.
        /// </summary>
        const float MinimumEnthalpy = 0.0f;
        /// <summary>
        /// The maximum enthalpy.
        /// </summary>
        const float MaximumEnthalpy = 460.0f;

        /// <summary>
        /// Returns the value unchanged, so the range limits that apply are the ones enforced by the
        /// Normalize helpers.
        /// </summary>
        static float bound(float v, float min, float max)
        {
            return v;
        }

        /// <summary>
        /// Calculates the dew point temperature.
        /// </summary>
        /// <param name="t">Temperature (°C).</param>
        /// <param name="rh">Relative humidity (%).</param>
        /// <returns>The dew point temperature (°C).</returns>
        public static float DewPointTemperature(float t, float rh)
        {
            // The vapour pressure comes from temperature and humidity already clamped to 0..60 °C
            // and 0..100 %.
            float e = ActualVaporPressure(t, rh);
            // This inverts the saturation curve: the ratio to 0.61121 kPa, which is the saturation
            // pressure at 0 °C, gives a dew point of 0 °C when e equals that value.
            return (float)((243.5f * Math.Log(e / 0.61121f)) / (17.67f - Math.Log(e / 0.61121f)));
        }

        /// <summary>
        /// Calculates the enthalpy of moist air.
        /// </summary>
        /// <param name="t">Temperature (°C).</param>
        /// <param name="rh">Relative humidity (%).</param>
        /// <param name="p">Pressure (kPa).</param>
        /// <returns>The enthalpy of moist air (kJ/kg).</returns>
        public static float Enthalpy(float t, float rh, float p)
        {
            t = NormalizeTemp(t);
            rh = NormalizeHumidity(rh);
            p = NormalizePressure(p);

            // NaN fails every comparison in the Normalize helpers, so it passes through them
            // unchanged and has to be caught here.
            if (float.IsNaN(t) || float.IsNaN(rh))
            {
                return float.NaN;
            }

            t = bound(t, MinimumTemperature, MaximumTemperature);
            rh = bound(rh, MinimumRelativeHumidity, MaximumRelativeHumidity);
            p = bound(p, MinimumPressure, MaximumPressure);

            // HumidityRatio returns grams per kilogram of dry air, so dividing by 1000 gives
            // kg/kg.
            float w = (HumidityRatio(t, rh, p) / 1000.0f);
            // For example, t = 20 and w = 0.01 give 20.114 + 0.01 × 2537.8 ≈ 45.49 kJ/kg.
            float h = ((1.007f * t) - 0.026f + w * (2501 + 1.84f * t));

            // Negative results are reported as zero, which keeps the output at or above
            // MinimumEnthalpy.
            return (h < 0.0f) ? 0.0f : h;
        }
        /// <summary>
        /// Calculates the relative humidity.
        /// </summary>
        /// <param name="t">Temperature (°C).</param>
        /// <param name="e">Enthalpy (kJ/kg).</param>
        /// <param name="p">Pressure (kPa).</param>
        /// <returns>The relative humidity (%).</returns>
        public static float RelativeHumidity(float t, float e, float p)
        {
            t = NormalizeTemp(t);
            e = NormalizeEnthalpy(e);
            p = NormalizePressure(p);

            // Temperature and enthalpy are clamped before this step, so t + 237.7 is always
            // positive.
            float c1 = (float)Math.Exp(4104.9336f / (t + 237.7f));
            float c2 = -0.000000032990087f * (p * 1000) * (t - 1.0f * (e - 0.00000000023137656f));
            float c3 = t + 6.374185f * (e + 1555.7585f);

            float h = (c1 * c2) / c3;

            // The result is limited to 0..100 % so that callers always get a valid relative
            // humidity.
            return (h > MaximumRelativeHumidity) ? (MaximumRelativeHumidity)
                : ((h < 0.0f) ? 0.0f : h);
        }
        /// <summary>
        /// Calculates the absolute humidity (g/m^3).
        /// </summary>
        /// <param name="t">Temperature (°C).</param>
        /// <param name="rh">Relative humidity (%).</param>
        /// <returns>The absolute humidity (g/m^3).</returns>
        public static float AbsoluteHumidity(float t, float rh)
        {
            t = NormalizeTemp(t);
            rh = NormalizeHumidity(rh);

            // Multiplying kPa by 1000 gives Pa, and dividing by the vapour gas constant (J/kg·K)
            // times kelvin gives kg/m^3. The final factor of 1000 converts this to g/m^3.
            return (ActualVaporPressure(t, rh) * 1000.0f / ((t + 273.0f) * 461.495f)) * 1000.0f;
        }

        /// <summary>
        /// Calculates the humidity ratio.
        /// </summary>
        /// <param name="t">Temperature (°C).</param>
        /// <param name="rh">Relative humidity (%).</param>
        /// <param name="p">Pressure (kPa).</param>
        /// <returns>The humidity ratio.</returns>
        public static float HumidityRatio(float t, float rh, float p)
        {
            t = NormalizeTemp(t);
            rh = NormalizeHumidity(rh);
            p = NormalizePressure(p);

            float e = ActualVaporPressure(t, rh);

            // 0.62198 is the ratio of the molar masses of water and dry air. Multiplying by 1000
            // expresses the result in g/kg. Because pressure is at least 87 kPa and vapour
            // pressure stays small within the clamped range, p - e cannot reach zero.
            return 0.62198f * e / (p - e) * 1000.0f;
        }

        /// <summary>
        /// Calculates the air density (kg/m^3).
        /// </summary>
        /// <param name="t">Temperature (°C)</param>
        /// <param name="rh">Relative humidity (%).</param>
        /// <param name="p">Pressure (kPa)</param>
        /// <returns>The air density (kg/m^3).</returns>
        public static float AirDensity(float t, float rh, float p)
        {
            t = NormalizeTemp(t);
            rh = NormalizeHumidity(rh);
            p = NormalizePressure(p);

            float e = ActualVaporPressure(t, rh);

            // 0.287045 is the dry-air gas constant in kJ/kg·K, and 0.378 is 1 - 0.622, which
            // accounts for water vapour being lighter than air.
            return (p - 0.378f * e) / (0.287045f * (273.15f + t));
        }

        /// <summary> Calculates the saturation vapor pressure (kPa). </summary><param name="t">Temperature (°C).</param><returns>The saturation vapor pressure (kPa).</returns>
        public static float SaturationVaporPressure(float t)
        {
            t = NormalizeTemp(t);
            // At t = 0 the exponent is zero, so the result is exactly 0.61121 kPa.
            return 0.61121f * ((float)Math.Exp((18.678f - t / 234.5f) * t / (257.14f + t)));
        }
        /// <summary>
        /// Calculates the actual vapor pressure (kPa).
        /// </summary>
        /// <param name="t">Temperature (°C).</param>
        /// <param name="rh">Relative humidity (%).</param>
        /// <returns>The actual vapor pressure (kPa).</returns>
        public static float ActualVaporPressure(float t, float rh)
        {
            t = NormalizeTemp(t);
            rh = NormalizeHumidity(rh);

            // Relative humidity is a percentage, so dividing by 100 gives the fraction of
            // saturation.
            return SaturationVaporPressure(t) * rh / MaximumRelativeHumidity;
        }

        /// <summary>
        /// Calculates the wet-bulb temperature.
        /// </summary>
        /// <param name="t">Dry-bulb temperature (°C).</param>
        /// <param name="rh">Relative humidity (%).</param>
        /// <returns>The wet-bulb temperature (°C).</returns>
        public static float WetBulbTemperature(float t, float rh)
        {
            t = NormalizeTemp(t);
            rh = NormalizeHumidity(rh);

            // The correlation below works in °F, and the result is converted back to °C at the
            // end.
            t = t * 1.8f + 32.0f;
            float humSq = rh * rh;
            float tempSq = t * t;
            // This value is only used by the low-humidity branch, as the divisor of the squared
            // temperature.
            float wb = 1.0f / ((7.07971e-5f * rh) - (7.974e-7f * humSq) - (1.4649867e-3f));

            if (rh <= 46f)
            {
                wb = ((4.52703e-5f * humSq) - (8.48337e-5f * rh) + 0.6980954f) * 256.0f * t / 256.0f + (tempSq / wb) + 1.516f;
            }
            else
            {
                // At higher humidity the estimate can go above the dry bulb temperature, so it is
                // capped because wet bulb never exceeds dry bulb.
                wb = ((5.070882e-3f * rh) - (1.17389e-5f * humSq) + 0.61029094f) * 256.0f * t / 256.0f;

                if (wb > t)
                {
                    wb = t;
                }
            }

            return (wb - 32.0f) / 1.8f;
        }

        /// <summary>
        /// Calculates the heat index.
        /// </summary>
        /// <param name="t">Temperature (°C).</param>
        /// <param name="rh">Relative humidity (%).</param>
        public static float HeatIndex(float t, float rh)
        {
            t = NormalizeTemp(t);
            rh = NormalizeHumidity(rh);

            // Every threshold below is in °F. For example, the 40 °F cutoff is about 4.4 °C.
            t = t * 1.8f + 32.0f;

            float tSq;
            float humSq;
            float hi;

            // At or below 40 °F, no heat-index correction applies, so the temperature itself is
            // returned.
            if (t <= 40.0f)
            {
                hi = t;
            }
            else
            {
                float hi2 = 61.0f + ((t - 68.0f) * 1.2f) + (rh * 0.094f);
                // The simple estimate is averaged with the temperature first. The full regression
                // is used only when this average is above 79 °F.
                float f = 0.5f * (t + hi2);

                if (f > 79.0f)
                {
                    tSq = t * t;
                    humSq = rh * rh;
                    hi = -42.379f;
                    hi += 2.04901523f * t;
                    hi += 10.14333127f * rh;
                    hi += -0.22475541f * t * rh;
                    hi += -6.83783f * tSq / 1000.0f;
                    hi += -5.481717f * humSq / 100.0f;
                    hi += 1.22874f * tSq * rh / 1000.0f;
                    hi += 8.5282f * t * humSq / 10000.0f;
                    hi += -1.99f * tSq * humSq / 1000000.0f;

                    // In dry air between 80 and 112 °F, the regression overestimates. The
                    // correction is largest at 95 °F and falls to zero at 78 and 112 °F.
                    if ((rh <= 13.0f) && t >= 80.0f && t <= 112.0f)
                    {
                        float adj = ((13.0f - rh) / 4.0f) * (float)Math.Sqrt((17.0f - Math.Abs(t - 95.0f)) / 17.0f);
                        hi -= adj;
                    }
                    else
                    {
                        // In very humid air between 80 and 87 °F, the regression underestimates,
                        // so this correction adds to it.
                        if ((rh > 85.0f) && t >= 80.0f && t <= 87.0f)
                        {
                            float adj = (rh - 85.0f) / 10.0f * ((87.0f - t) / 5.0f);
                            hi += adj;
                        }
                    }
                }
                else
                {
                    hi = f;
                }
            }

            hi = (hi - 32.0f) / 1.8f;

            return hi;
        }

        /// <summary>
        /// Values outside the range are clamped to the nearest limit. NaN is returned unchanged
        /// because every comparison with it is false.
        /// </summary>
        private static float NormalizeTemp(float t)
        {
            if (t < MinimumTemperature)
            {
                return MinimumTemperature;
            }
            else if (t > MaximumTemperature)
            {
                return MaximumTemperature;
            }

            return t;
        }
        private static float NormalizeHumidity(float rh)
        {
            if (rh < MinimumRelativeHumidity)
            {
                return MinimumRelativeHumidity;
            }
            else if (rh > MaximumRelativeHumidity)
            {
                return MaximumRelativeHumidity;
            }

            return rh;
        }
        private static float NormalizePressure(float p)
        {
            if (p < MinimumPressure)
            {
                return MinimumPressure;
            }
            else if (p > MaximumPressure)
            {
                return MaximumPressure;
            }

            return p;
        }
        private static float NormalizeEnthalpy(float e)
        {
            if (e < MinimumEnthalpy)
            {
                return MinimumEnthalpy;
            }
            else if (e > MaximumEnthalpy)
            {
                return MaximumEnthalpy;
            }

            return e;
        }
    }
}
