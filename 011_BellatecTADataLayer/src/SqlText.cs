/*
 * Doubles single quotes so values fit inside quoted SQL literals; null passes through unchanged.
 */
using System;

namespace Bellatec.TA.DataLayer
{
	internal static class SqlText
	{
		internal static string Escape(string value)
		{
			if (value == null)
			{
				return null;
			}

			return value.Replace("'", "''");
		}
	}
}
