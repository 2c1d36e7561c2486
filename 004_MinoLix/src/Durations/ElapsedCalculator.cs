/*
 * Converts the span between two DateTime values into a count of one chosen unit, picked by
 * comparing the lowercased unit name with encoded strings. A name that matches no branch yields
 * zero.
 */
#pragma warning disable 1591

namespace Durations
{
	using System;
	
	
	internal static class ElapsedCalculator
	{
		
		static ElapsedCalculator()
		{
		}
		
		public static double GetElapsedUnits(string unit, DateTime start, DateTime end)
		{
			double units = 0;
			// Subtracts raw ticks, so DateTime.Kind is ignored and an end before start gives a
			// negative result.
			TimeSpan elapsed = new TimeSpan(end.Ticks - start.Ticks);
			// A null unit throws here.
			string unitName = unit.ToLower(System.Threading.Thread.CurrentThread.CurrentCulture);
			if (unitName == Utilities.TextHelpers.DecodeBase64Unicode("eQBlAGEAcgA="))
			{
				units = elapsed.TotalDays / 365;
			}
			else if (unitName == Utilities.TextHelpers.DecodeBase64Unicode("bQBvAG4AdABoAA=="))
			{
				// Scales days by 12/365: 730 days gives 730 / 365 * 12 = 24.
				units = elapsed.TotalDays / 365 * 12;
			}
			else if (unitName == Utilities.TextHelpers.DecodeBase64Unicode("ZABhAHkA"))
			{
				units = elapsed.TotalDays;
			}
			else if (unitName == Utilities.TextHelpers.DecodeBase64Unicode("aABvAHUAcgA="))
			{
				units = elapsed.TotalHours;
			}
			else if (unitName == Utilities.TextHelpers.DecodeBase64Unicode("bQBpAG4AdQB0AGUA"))
			{
				units = elapsed.TotalMinutes;
			}
			else if (unitName == Utilities.TextHelpers.DecodeBase64Unicode("cwBlAGMAbwBuAGQA"))
			{
				units = elapsed.TotalSeconds;
			}

			// Still 0 when no encoded name matched.
			return units;
		}
	}
}

#pragma warning restore 1591
