/*
 * Carries the user's search settings to ProcessSearch; every string setter trims, so " X12 "
 * searches as "X12", and assigning null throws.
 */
using System;

namespace Bellatec.ServiceReportSearch
{
	public class SearchCriteria
	{
		string		_path;
		DateTime	_startDate;
		/// <summary>
		/// EndDate defaults to DateTime.MinValue like StartDate, so unless set the range covers
		/// only that instant and the full-range shortcut in WithinDateRange does not apply.
		/// </summary>
		DateTime	_endDate;
		/// <summary>
		/// Text fields start as null and FoundInFile calls Equals on each, so all must be assigned,
		/// with "" to leave a field out of the search.
		/// </summary>
		string		_dealerCode;
		string		_workOrder;
		string		_employeeId;
		string		_serialNumber;
		string		_model;
		string		_customer;
		string		_equipmentLocation;
		bool		_fileTypeXML;
		bool		_fileTypeSTW;

		public string Path
		{
			get { return _path.Trim(); }
			set { _path = value.Trim(); }
		}

		public DateTime StartDate
		{
			get { return _startDate; }
			set { _startDate = value; }
		}

		public DateTime EndDate
		{
			get { return _endDate; }
			set { _endDate = value; }
		}

		public string DealerCode
		{
			get { return _dealerCode; }
			set { _dealerCode = value.Trim(); }
		}

		public string WorkOrder
		{
			get { return _workOrder; }
			set { _workOrder = value.Trim(); }
		}

		public string EmployeeId
		{
			get { return _employeeId; }
			set { _employeeId = value.Trim(); }
		}

		public string SerialNumber
		{
			get { return _serialNumber; }
			set { _serialNumber = value.Trim(); }
		}

		public string Model
		{
			get { return _model; }
			set { _model = value.Trim(); }
		}

		public string Customer
		{
			get { return _customer; }
			set { _customer = value.Trim(); }
		}

		public string EquipmentLocation
		{
			get { return _equipmentLocation; }
			set { _equipmentLocation = value.Trim(); }
		}

		public bool FileTypeXML
		{
			get { return _fileTypeXML; }
			set { _fileTypeXML = value;	}
		}

		public bool FileTypeSTW
		{
			get { return _fileTypeSTW; }
			set { _fileTypeSTW = value;	}
		}
	}
}
