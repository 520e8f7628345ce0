using System;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;
using System.Globalization;
using System.Windows.Forms;

namespace Bellatec.ServiceReport.Utility
{
	/// <summary>
	/// Summary description for DBHelper.
	/// </summary>
	public class DBHelper
	{
		private static string shortTimePattern = "";
		public DBHelper()
		{
		}

		/// <summary>
		/// Convert empty string to DBNull for database to use
		/// </summary>
		/// <param name="dataValue">input data</param>
		/// <returns>
		/// This is one place where 'object' types are declared
		/// because the returned type can be a mixture of string
		/// or System.DBNull depending upon parameter data values.
		/// </returns>
		public static object EmptyStringToDBNull(object dataValue)
		{
			// A null dataValue throws here; only values whose text is empty become DBNull.
			if(dataValue.ToString().Length > 0)
				return dataValue;

			return DBNull.Value;
		}

		/// <summary>
		/// On a result set from a query and a specified column name, gets the value of a particular row
		/// </summary>
		/// <param name="dr">A result set from a query, the DataRow.</param>
		/// <param name="columnName">The column name of which to find the data in.</param>
		/// <param name="notFoundIsDBNull">If the column is not found, if you want to return the value of the field as DBNull for database storing.</param>
		/// <param name="defaultValue">Any default value to use for if the column data is string.Empty. Useful for non nullable data columns or designing a more custom query result.</param>
		/// <returns>A data object, varying in type of what the DataRow result set column is.</returns>
		public static object GetColumnValueAtRow(DataRow dr, string columnName, bool notFoundIsDBNull, object defaultValue)
		{
			try
			{
				// A missing column gives DBNull when notFoundIsDBNull is true; otherwise the
				// exception is logged and rethrown to the caller.
				if(dr.Table.Columns.Contains(columnName))
				{
					object colValue = dr[columnName];

					// Both an empty string and DBNull have empty text, so either one returns
					// defaultValue.
					if(colValue.ToString().Length == 0)
						return defaultValue;

					return colValue;
				}
				else
				{
					if(notFoundIsDBNull)
						return DBNull.Value;

					throw new NullReferenceException();
				}

			}
			catch (Exception e)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,e.Message);

				throw e;
			}

		}

		/// <summary>
		/// Converts XML strings to their original values, such as '&amp;lt;' into '&lt;'
		/// </summary>
		/// <param name="strXML">The string to convert.</param>
		/// <returns></returns>
		public static string ConvertXMLData(string strXML)
		{
			strXML = strXML.Replace("&lt;", "<");
			strXML = strXML.Replace("&gt;", ">");
			strXML = strXML.Replace("&apos;", "'");
			strXML = strXML.Replace("&quot;", "\"");
			// "&amp;" is replaced last, so "&amp;lt;" turns into "&lt;" and is not decoded a
			// second time into "<".
			strXML = strXML.Replace("&amp;", "&");

			return strXML;
		}

		/// <summary>
		/// Formats the date into a string format for table display.  
		/// </summary>
		/// <param name="dateTime">The datetime object, which can be obtained from SqlDataReader.GetDateTime().</param>
		/// <returns></returns>
		public static string FormatDateTime(object dateTime)
		{
			// If the date time is null, empty it out
			if(dateTime==null || dateTime==System.DBNull.Value)
			{
				return "";
			}
			
			string strDateTime = "";

			// If the date time object typecasts, format the object for output, otherwise it is not a date time object, so assume string
			try
			{
				string dDateTime = dateTime.ToString();

				// Round-trips through text so both DateTime values and date strings are accepted;
				// a string that does not parse gives "" after logging.
				strDateTime = DateTime.Parse(dDateTime).ToString("yyyy-MM-dd HH:mm:ss");
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				// There was a problem, so make the string empty.
				strDateTime = "";
			}

			return strDateTime;
		}

		public static string FormatDateTimeLocal(object dateTime)
		{
			// If the date time is null, empty it out
			if(dateTime==null || dateTime==System.DBNull.Value)
			{
				return "";
			}
			
			string strDateTime = "";

			// If the date time object typecasts, format the object for output, otherwise it is not a date time object, so assume string
			try
			{
				string dDateTime = dateTime.ToString();

				DateTime dx = DateTime.Parse(dDateTime);
				strDateTime = dx.ToString(Application.CurrentCulture.DateTimeFormat.ShortDatePattern) + " " + dx.ToString(GetShortTimePatternFromLongTimePattern(Application.CurrentCulture.DateTimeFormat));
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				// There was a problem, so make the string empty.
				strDateTime = "";
			}

			return strDateTime;
		}

		/// <summary>
		/// Formats the date into a string format for table display.  
		/// </summary>
		/// <param name="dateTime">The datetime object, which can be obtained from SqlDataReader.GetDateTime().</param>
		/// <returns></returns>
		public static string FormatDate(object dateTime)
		{
			// If the date time is null, empty it out
			if(dateTime==null || dateTime==System.DBNull.Value)
			{
				return "";
			}
			
			string strDateTime = "";

			// If the date time object typecasts, format the object for output, otherwise it is not a date time object, so assume string
			try
			{
				// Unlike FormatDateTime, only a real DateTime is accepted here; a string fails the
				// cast and gives "".
				strDateTime = ((DateTime)dateTime).ToString("yyyy-MM-dd");
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				// There was a problem, so make the string empty.
				strDateTime = "";
			}

			return strDateTime;
		}

		public static string FormatDateLocal(object dateTime)
		{
			// If the date time is null, empty it out
			if(dateTime==null || dateTime==System.DBNull.Value)
			{
				return "";
			}
			
			string strDateTime = "";

			// If the date time object typecasts, format the object for output, otherwise it is not a date time object, so assume string
			try
			{
				strDateTime = ((DateTime)dateTime).ToString(Application.CurrentCulture.DateTimeFormat.ShortDatePattern);
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				// There was a problem, so make the string empty.
				strDateTime = "";
			}

			return strDateTime;
		}
		
		/// <summary>
		/// Formats a time structure from the Sql date object type.
		/// </summary>
		/// <param name="dateTime">The datetime object, which can be obtained from SqlDataReader.GetDateTime().</param>
		/// <returns>The time in hours and minutes, 24 hour format</returns>
		public static string FormatTime(object dateTime)
		{
			// If the date time is null, empty it out
			if(dateTime==null || dateTime==System.DBNull.Value)
			{
				return "";
			}
			
			string strDateTime = "";

			// If the date time object typecasts, format the object for output, otherwise it is not a date time object, so assume string
			try
			{
				strDateTime = ((DateTime)dateTime).ToString("HH:mm");
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				// There was a problem, so make the string empty.
				strDateTime = "";
			}

			return strDateTime;
		}
		/// <summary>
		/// Formats a time structure from the Sql date object type, local time
		/// </summary>
		/// <param name="dateTime">The datetime object, which can be obtained from SqlDataReader.GetDateTime().</param>
		/// <returns>The time in hours and minutes, in the current culture's format</returns>
		public static string FormatTimeLocal(object dateTime)
		{
			// If the date time is null, empty it out
			if(dateTime==null || dateTime==System.DBNull.Value)
			{
				return "";
			}
			
			string strDateTime = "";

			// If the date time object typecasts, format the object for output, otherwise it is not a date time object, so assume string
			try
			{
				strDateTime = ((DateTime)dateTime).ToString(GetShortTimePatternFromLongTimePattern(Application.CurrentCulture.DateTimeFormat));
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				// There was a problem, so make the string empty.
				strDateTime = "";
			}

			return strDateTime;
		}

		/// <summary>
		/// Result is cached in a static field on the first call and returned for every later call,
		/// even if a different culture is passed in. Seconds are cut out together with the
		/// separator before them: with ":" as separator, "h:mm:ss tt" becomes "h:mm tt".
		/// </summary>
		public static string GetShortTimePatternFromLongTimePattern(DateTimeFormatInfo dtfi)
		{
			if(shortTimePattern.Length > 0)
				return shortTimePattern;

			string timef = dtfi.LongTimePattern;

			// The separator comes from the application culture, not from dtfi, so the two have to
			// agree for the seconds to be found.
			string TimeSep = Application.CurrentCulture.DateTimeFormat.TimeSeparator;
			string lookforstr = TimeSep + "ss"; // seconds
			string lookforstrsingle = TimeSep + "s";

			// The two-letter form has to be removed first; removing ":s" first would leave a stray
			// "s" behind from ":ss".
			if(timef.Contains(lookforstr))
			{
				timef = timef.Remove(timef.IndexOf(lookforstr), lookforstr.Length);
			}
			if(timef.Contains(lookforstrsingle))
			{
				timef = timef.Remove(timef.IndexOf(lookforstrsingle), lookforstrsingle.Length);
			}

			shortTimePattern = timef;
			return timef;
		}

		/// <summary>
		/// Formats a floating point precision number cleanly.  Floats in the database are non-null so
		/// they will never return 'null', but 'null' is handled as an empty string.
		/// </summary>
		/// <param name="num">Floating point number, single precision.</param>
		/// <returns></returns>
		public static string FormatFloat(object num)
		{
			if(num==null || num==System.DBNull.Value)
			{
				return "";
			}

			string strFormattedFloat = "";
	
			try
			{
				// Invariant culture always uses "." as the decimal mark, e.g. 2.5 gives "2.5"
				// whatever the user's locale.
				strFormattedFloat = Convert.ToSingle(num).ToString(System.Globalization.CultureInfo.InvariantCulture);
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				// There was a problem, so make the string empty.
				strFormattedFloat = "";
			}
			
			return strFormattedFloat;
		}

		public static string FormatFloatLocal(object num)
		{
			if(num==null || num==System.DBNull.Value)
			{
				return "";
			}

			string strFormattedFloat = "";
	
			try
			{
				// Uses the user's culture, so 2.5 can show as "2,5".
				strFormattedFloat = Convert.ToSingle(num).ToString(Application.CurrentCulture);
			}
			catch(Exception err)
			{
				ExceptionWriter.WriteToDBLog((long) ServiceReportExceptionType.DataLevelException,
					(long) LogTypeConstants.SERVICE_REPORT_DAL,
					MethodInfo.GetCurrentMethod().Name,err.Message);		
				// There was a problem, so make the string empty.
				strFormattedFloat = "";
			}
			
			return strFormattedFloat;
		}
	}
}
