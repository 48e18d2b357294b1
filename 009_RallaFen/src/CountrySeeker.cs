/*
 * Finds the English name of the user's country. On the first call it builds a table from
 * three-letter region codes to English names, using the installed specific cultures. It then asks
 * kernel32 for the user's nation geo id and the requested geo information, and looks the returned
 * text up in that table. It returns null when the lookup misses or a call throws.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text;

namespace RallaFen
{
	internal static class CountrySeeker
	{
		[DllImport("kernel32.dll", ExactSpelling=true, SetLastError=true)]
		private static extern int GetUserGeoID(GeoClass geoClass);

		[DllImport("kernel32.dll")]
		private static extern int GetUserDefaultLCID();

		[DllImport("kernel32.dll")]
		private static extern int GetGeoInfo(int geoid, int geoType, StringBuilder lpGeoData, int cchData, int langid);

		public enum GeoClass
		{
			Nation = 16,
			Region = 14,
		}

		public enum SYSGEOTYPE
		{
			GEO_NATION = 1,
			GEO_LATITUDE,
			GEO_LONGITUDE,
			GEO_ISO2,
			GEO_ISO3,
			GEO_RFC1766,
			GEO_LCID,
			GEO_FRIENDLYNAME,
			GEO_OFFICIALNAME,
			GEO_TIMEZONES,
			GEO_OFFICIALLANGUAGES,
			GEO_ISO_UN_NUMBER,
			GEO_PARENT,
			GEO_DIALINGCODE,
			GEO_CURRENCYCODE,
			GEO_CURRENCYSYMBOL,
			GEO_NAME,
			GEO_ID
		}

		private static Dictionary<string, string> alpha3ToFullCountryName = new Dictionary<string, string>();

		public static string GetCountry(SYSGEOTYPE geoType)
		{
			// Cultures whose LCID RegionInfo rejects are skipped; when two cultures share a region
			// code, the first name added is kept.
			if (alpha3ToFullCountryName.Count == 0)
			{
				CultureInfo[] InstalledCultures = CultureInfo.GetCultures(CultureTypes.SpecificCultures);
				foreach (CultureInfo culture in InstalledCultures)
				{
					try
					{
						RegionInfo region = new RegionInfo(culture.LCID);
						if (!alpha3ToFullCountryName.ContainsKey(region.ThreeLetterISORegionName))
						{
							alpha3ToFullCountryName.Add(region.ThreeLetterISORegionName, region.EnglishName);
						}
					}
					catch
					{

					}

				}

			}
			try
			{
				int GeoID = GetUserGeoID(GeoClass.Nation);
				int LCID = GetUserDefaultLCID();
				StringBuilder Res = new StringBuilder(100);

				// The call's return value is not checked, so an empty buffer gives an empty code
				// and the method falls through to null.
				GetGeoInfo(GeoID, (int)geoType, Res, Res.Capacity, LCID);
				string alpha3code = Res.ToString().Trim();

				string fullCountryName;
				// Only text equal to a three-letter code in the table produces a name, as with
				// GEO_ISO3; other kinds of text return null.
				if (!string.IsNullOrEmpty(alpha3code) && alpha3ToFullCountryName.TryGetValue(alpha3code, out fullCountryName))
				{
					return fullCountryName;
				}

			}
			catch { }
			return null;
		}
	}
}
