/*
 * Holds one service report as seven string fields that can be serialized through DataContract and
 * bound in a UI. Values come either all at once from the full constructor, which writes the fields
 * directly and raises nothing, or one at a time through the property setters, which store the
 * value and then raise PropertyChanged with the property's name.
 */
using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Bellatec.SR.ServiceReportDataStructures
{
    [DataContract]
    public class ServiceReport : INotifyPropertyChanged
    {
        private String sruniqueid;
        private String workordernumber;
        private String serialnumber;
        /// <summary>
        /// Kept as text, so no date format or parsing is applied here.
        /// </summary>
        private String servicedate;
        private String employeeid;
        private String customername;
        private String filename;

        public ServiceReport() { }

        /// <summary>
        /// Assigns fields directly rather than through the setters, so no PropertyChanged is
        /// raised; null arguments are stored as given.
        /// </summary>
        public ServiceReport(String srUniqueId, String workordernumber, String serialnumber, String servicedate, String employeeid, String customername, String filename)
        {
            this.sruniqueid = srUniqueId;
            this.workordernumber = workordernumber;
            this.serialnumber = serialnumber;
            this.servicedate = servicedate;
            this.employeeid = employeeid;
            this.customername = customername;
            this.filename = filename;
        }

        #region INotifyPropertyChanged Members

        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        [DataMember]
        public String SRUniqueID
        {
            get { return this.sruniqueid; }
            // Unlike the other setters, this one raises no PropertyChanged, so a bound view does
            // not refresh when the ID changes.
            set { this.sruniqueid = value; }
        }

        [DataMember]
        public String WorkorderNumber
        {
            get { return this.workordernumber; }
            set
            {
                this.workordernumber = value;
                // The string must match the property name exactly, or bindings on that property
                // will not update.
                this.OnPropertyChanged("WorkorderNumber");
            }
        }

        [DataMember]
        public String Serialnumber
        {
            get { return this.serialnumber; }
            set
            {
                this.serialnumber = value;
                this.OnPropertyChanged("Serialnumber");
            }
        }

        [DataMember]
        public String Servicedate
        {
            get { return this.servicedate; }
            set
            {
                this.servicedate = value;
                this.OnPropertyChanged("Servicedate");
            }
        }

        [DataMember]
        public String EmployeeId
        {
            get { return this.employeeid; }
            set
            {
                this.employeeid = value;
                this.OnPropertyChanged("EmployeeId");
            }
        }

        [DataMember]
        public String Customername
        {
            get { return this.customername; }
            set
            {
                this.customername = value;
                this.OnPropertyChanged("Customername");
            }
        }
        [DataMember]
        public String Filename
        {
            get { return this.filename; }
            set
            {
                this.filename = value;
                this.OnPropertyChanged("Filename");
            }
        }

        /// <summary>
        /// Copies the event to a local first so a handler removed between the check and the call
        /// cannot cause a null invocation; the event fires even when the new value equals the old.
        /// </summary>
        protected void OnPropertyChanged(string propValue)
        {
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
                handler(this, new PropertyChangedEventArgs(propValue));
        }
    }
}
