using System;

namespace TechnicalAnalysis.Literals
{
    /// <summary>
    /// Caption keys in the form "TA:TA-nnn"; the trailing comments give the English text each key
    /// stands for.
    /// </summary>
    public class Captions
    {
        public const string TA001 = "TA:TA-001"; //TECHNICAL ANALYSIS
        public const string TA002 = "TA:TA-002";//TA I
        public const string TA003 = "TA:TA-003";//System
        public const string TA004 = "TA:TA-004";//Test
        public const string TA005 = "TA:TA-005";//Not inspected
        public const string TA006 = "TA:TA-006";//Blank
        public const string TA007 = "TA:TA-007";//Action
        public const string TA008 = "TA:TA-008";//Monitor
        public const string TA009 = "TA:TA-009";//Normal
        public const string TA010 = "TA:TA-010";//Comments
        public const string TA011 = "TA:TA-011";//File
        public const string TA012 = "TA:TA-012";//New
        public const string TA013 = "TA:TA-013";//Open...
        public const string TA014 = "TA:TA-014";//Save as...
        public const string TA015 = "TA:TA-015";//Cancel
        public const string TA016 = "TA:TA-016";//Copyright 2005
        public const string TA017 = "TA:TA-017";//TA II
        public const string TA018 = "TA:TA-018";//Detail
        public const string TA019 = "TA:TA-019";//editableDesc
        public const string TA020 = "TA:TA-020";//Status
        public const string TA021 = "TA:TA-021";//Type
        public const string TA022 = "TA:TA-022";//Units
        public const string TA023 = "TA:TA-023";//Observation
        public const string TA024 = "TA:TA-024";//Specification
        public const string TA025 = "TA:TA-025";//(+) Tolerance
        public const string TA026 = "TA:TA-026";//(-) Tolerance
        public const string TA027 = "TA:TA-027";//edtblComments
        public const string TA028 = "TA:TA-028";//Repair Recommendation
        public const string TA029 = "TA:TA-029";//Analysis Category
        public const string TA030 = "TA:TA-030";//Number of Analysis
        public const string TA031 = "TA:TA-031";//Inspection Type
        public const string TA032 = "TA:TA-032";//SIS Search Criteria
        public const string TA033 = "TA:TA-033";//lblSISSearchManualVal
        public const string TA034 = "TA:TA-034";//Date
        public const string TA035 = "TA:TA-035";//dtStandardDate
        public const string TA036 = "TA:TA-036";//Time
        public const string TA037 = "TA:TA-037";//dtpDateTime
        public const string TA038 = "TA:TA-038";//Hrs
        public const string TA039 = "TA:TA-039";//Inspector
        public const string TA040 = "TA:TA-040";//Dealer Code
        public const string TA041 = "TA:TA-041";//Product
        public const string TA042 = "TA:TA-042";//Model
        public const string TA043 = "TA:TA-043";//Serial Num.
        public const string TA044 = "TA:TA-044";//Work Order
        public const string TA045 = "TA:TA-045";//Customer
        public const string TA046 = "TA:TA-046";//Temp.Unit
        public const string TA047 = "TA:TA-047";//SMU
        public const string TA048 = "TA:TA-048";//Hours
        public const string TA049 = "TA:TA-049";//lblManufacturer
        public const string TA050 = "TA:TA-050";//Fail
    }
}
