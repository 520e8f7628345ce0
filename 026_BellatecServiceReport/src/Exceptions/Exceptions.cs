using System;

namespace Bellatec.ServiceReport.Exceptions
{
	/// <summary>
	/// Application codes of the log (the ModuleID column of ExceptionWriter).
	/// </summary>
	public class AppID
	{
		public const int ServiceReport = 1000;
		public const int Integrator = 1021;
	}

	/// <summary>
	/// Message types of the log (the MessageType column of ExceptionWriter).
	/// </summary>
	public class LogLevel
	{
		public const int ERROR = 3001;
		public const int GENERAL_ERROR = 3002;
		public const int UI_ERROR = 3003;
		public const int DB_ERROR = 3004;
		public const int LANGUAGE_ERROR = 3005;
		public const int SERVICE_ERROR = 3006;
		public const int VERSION_ERROR = 3007;
	}

	/// <summary>The report XML could not be read into the sections.</summary>
	public class DataReadingException : Exception
	{
		public DataReadingException(string message) : base(message) { }
	}

	/// <summary>The report XML could not be generated from the sections.</summary>
	public class DataGenerationException : Exception
	{
		public DataGenerationException(string message) : base(message) { }
	}

	/// <summary>A segment or operation of that name already exists.</summary>
	public class AlreadyExistsException : Exception
	{
		public AlreadyExistsException(string message) : base(message) { }
	}

	/// <summary>A segment or operation name is not valid.</summary>
	public class InvalidNameException : Exception
	{
		public InvalidNameException(string message) : base(message) { }
	}
}
