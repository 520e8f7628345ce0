using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Runtime.CompilerServices;
using ECMPlugin.Views.Interfaces;

namespace Common 
{
    /// <summary>
    /// This class is the base class for any ECM form control.  It adds control binding as well
    /// as provides an interface for each control to update its corresponding RBWriteVariable
    /// </summary>
    public class CECMControl : INotifyPropertyChanged
    {
        protected string m_Data;
        protected IControlVariable m_UpdateVariable;

        /// <summary>
        /// Binds the control property to Value with OnPropertyChanged, so every edit runs the Value
        /// setter at once. FormControl must not be null.
        /// </summary>
        public CECMControl(Control FormControl, string ControlProperty)
        {
            m_Data = string.Empty;
            FormControl.DataBindings.Add(ControlProperty, this, "Value", false, DataSourceUpdateMode.OnPropertyChanged);
            m_UpdateVariable = null;
        }

        public CECMControl(Control FormControl, string ControlProperty, IControlVariable UpdateVariable)
        {
            m_Data = string.Empty;
            FormControl.DataBindings.Add(ControlProperty, this, "Value", false, DataSourceUpdateMode.OnPropertyChanged);
            m_UpdateVariable = UpdateVariable;
        }

        /// <summary>
        /// The update variable is told of a change only when someone is listening to
        /// PropertyChanged; with no listeners it is never called.
        /// </summary>
        public void SendChangeEvent()
        {
            // Test for Listeners and the whole PropertyChanged thing in general
            if (PropertyChanged != null)
            {
#pragma warning disable 168
                PropertyChanged(this, new PropertyChangedEventArgs("Value"));
#pragma warning restore 168

                if (m_UpdateVariable != null)
                {
                    m_UpdateVariable.ValueChanged(GetValue());
                }
            }
        }

        /// <summary>
        /// PROPERTY
        /// This property will get and set the value stored in the control
        /// </summary>
        public string Value
        {
            // A derived SetValue runs before the event, so both listeners and the update variable
            // read the new value.
            set
            {
                SetValue(value);

                SendChangeEvent();
            }

            get
            {
                return GetValue();
            }
        }

        /// <summary>
        /// METHOD SetValue
        ///
        /// This is a virtual function that will allow the setting of the value of the control.  This
        /// function is performed when the PropertyChanged event is sent to us by windows.  If this function is not 
        /// set for a control, it will just set the value an internal private variabled called m_Data
        /// </summary>
        protected virtual void SetValue(string Value) 
        {
            m_Data = Value;
        }


        /// <summary>
        /// METHOD GetValue
        ///
        /// This is a vritual function that will allow the retrieval of the value in the control.  This function
        /// is used to get the value in the control.  If this function is not set for a control, it will just try
        /// to return the internal private variable m_Data.
        /// </summary>
        protected virtual string GetValue()
        {
            return m_Data;
        }
        public event PropertyChangedEventHandler PropertyChanged;

    }

    /// <summary>
    /// This class is specifically a control wrapper for a ComboBox with a single word
    /// as its value type.  Supports Endianness via a boolean and ConstructedType (string).
    /// </summary>
    public class ByteComboBox  : CECMControl
    {
        protected ComboBox m_BDTComboBox;
        
        /// <summary>
        /// The enum value shown; the combo box lists every value of its enum type.
        /// </summary>
        protected Enum m_CurValue;
        protected Int32 m_Length;

       /// <summary>
       /// Length is how many low-order bytes ByteData returns.
       /// </summary>
       public ByteComboBox(ComboBox BDTComboBox, Enum DataSource, Int32 Length) : base(BDTComboBox, "SelectedItem")
       {
           m_BDTComboBox = BDTComboBox;
           m_CurValue = DataSource;
           m_Length = Length;
           
           m_BDTComboBox.DataSource = System.Enum.GetValues(DataSource.GetType());

           m_BDTComboBox.DropDownStyle = ComboBoxStyle.DropDownList;

           SetEventHandlers(true);
       }

       public List<byte> ByteData
       {
           get 
           {
               List<byte> Temp = new List<byte>(m_Length);

               // For example, a value of 0x0102 with Length 3 gives 02 01 00 (least significant
               // byte first). Values above 32 bits do not fit in UInt32, so Convert.ToUInt32
               // throws for them.
               UInt32 Val = System.Convert.ToUInt32(m_CurValue);

               for (int i = 0; i < m_Length; i ++)
               {
                   Temp.Add((byte)Val);
                   Val >>= 8;
               }

               return Temp; 
           }
       }

       /// <summary>
       /// This hides the base SetValue(string) instead of overriding it; selecting the item raises
       /// SelectedIndexChanged, which sets m_CurValue again to the same value.
       /// </summary>
       public void SetValue(Enum Value)
       {
           m_CurValue = Value;
           m_BDTComboBox.SelectedItem = m_CurValue;
       }

       protected void SetEventHandlers(bool Enabled)
       {
           if (Enabled)
           {
               m_BDTComboBox.SelectedIndexChanged += new EventHandler(this.ComboBox_ValueChanged); 
           }
           else
           {
               m_BDTComboBox.SelectedIndexChanged -= new EventHandler(this.ComboBox_ValueChanged);
           }
       }

       protected override string GetValue()
       {
           // Reading the value also resets the selection to m_CurValue, so the combo box always
           // shows the stored value.
           m_BDTComboBox.SelectedItem = m_CurValue;
           return m_CurValue.ToString();
       }


       private void ComboBox_ValueChanged(System.Object sender, System.EventArgs e)
       {
           m_CurValue = (Enum)m_BDTComboBox.SelectedItem;
       }
    }

    /// <summary>
    /// A one-way binding that shows a property of DataClass in a TextBox as text. DataClass must be
    /// of type ObjectType or the cast in GetValue throws.
    /// </summary>
    public class TextChangeWrapper <ObjectType, PropertyType> : INotifyPropertyChanged  where ObjectType : new()
    {
        private Regex m_TextValidator;
        private TextBox m_BDTTextBox;
        private bool m_ReadOnly;
        private Int32 m_Length;
        private INotifyPropertyChanged m_DataClass;
        private string m_DataClassProperty;
        
        public TextChangeWrapper(TextBox BDTTextBox, bool ReadOnly, Int32 Length, INotifyPropertyChanged DataClass, String PropertyName, String TextValidation)
        {
            // The binding is added before the fields are set, so reading ControlValue at this
            // point would use a null data class.
            Binding Temp = new Binding("Text", this, "ControlValue", false, DataSourceUpdateMode.OnPropertyChanged);

            BDTTextBox.DataBindings.Add(Temp);
            
            DataClass.PropertyChanged += new PropertyChangedEventHandler(this.PropertyClassChanged);

            m_TextValidator = new Regex(TextValidation, RegexOptions.IgnoreCase);

            m_DataClassProperty = PropertyName; 
            
            m_DataClass = DataClass;
           
            m_BDTTextBox = BDTTextBox;
            
            m_ReadOnly = ReadOnly;
            
            m_Length = Length;

            SetControlProperties();

            SetEventHandlers(true);
        }

        public void SendChangeEvent()
        {
            // Test for Listeners and the whole PropertyChanged thing in general
            if (PropertyChanged != null)
            {
#pragma warning disable 168
                PropertyChanged(this, new PropertyChangedEventArgs("ControlValue"));
#pragma warning restore 168
            }
        }

        /// <summary>
        /// PROPERTY
        /// This property will get and set the value stored in the control
        /// </summary>
        public string ControlValue
        {
            // Writes from the TextBox are dropped; the text always comes from the data class
            // property.
            set
            {
            }

            get
            {
                return GetValue();
            }
        }

        private string GetValue()
        {
            // The 16 is passed along with the property name; its meaning lies inside
            // RunTimeProperty.
            String Temp = Common.RuntimeUtility.RunTimeProperty<ObjectType>.GetPropertyValue<PropertyType, string>((ObjectType)m_DataClass, m_DataClassProperty, 16);

            return Temp;
        }



       protected void SetControlProperties()
       {
           m_BDTTextBox.ReadOnly = m_ReadOnly;

           m_BDTTextBox.MaxLength = m_Length;

           // A length of zero or less forces read-only whatever ReadOnly says.
           if (m_Length <=0)
           {
               m_BDTTextBox.ReadOnly = true;
           }
       }

       protected void SetEventHandlers(bool Enabled)
       {
           if (Enabled)
           {
               m_BDTTextBox.Validating += new System.ComponentModel.CancelEventHandler(this.BDTTextBox_Validate);
           }
           else
           {
               m_BDTTextBox.Validating -= new System.ComponentModel.CancelEventHandler(this.BDTTextBox_Validate);
           }
       }

       private void PropertyClassChanged(object sender, PropertyChangedEventArgs e)
       {
       }
       
       /// <summary>
       /// Text that does not match the pattern cancels validation, so focus stays in the box until
       /// the text matches.
       /// </summary>
       private void BDTTextBox_Validate(object sender, CancelEventArgs e)
       {
           if (m_TextValidator != null)
           {
               if (!m_TextValidator.IsMatch(m_BDTTextBox.Text))
               {
                   e.Cancel = true;
               }
           }
           else
           {
               e.Cancel = true; 
           }
       }
       public event PropertyChangedEventHandler PropertyChanged;
    }
}
