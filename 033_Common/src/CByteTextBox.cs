/*
 * Shows a list of bytes as a hexadecimal string in a WinForms TextBox, with the base CECMControl
 * bound to the box's Text property. The bytes sit in m_ByteData, most significant first. The
 * public SetValue overloads replace them, pad or trim them to Length through SizeToLength, then
 * raise the change event. The string SetValue parses hex text back into bytes. Focus events
 * rewrite the box from the stored bytes, and key presses are limited to hex digits and backspace.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;

namespace Common
{
  public class CByteTextBox : CECMControl
  {
    protected TextBox m_BDTTextBox;
    /// <summary>
    /// Most significant byte first: SizeToLength pads and trims at index 0.
    /// </summary>
    protected List<byte> m_ByteData;
    protected Boolean m_ReadOnly;
    /// <summary>
    /// The byte count the data is kept at; zero or less also forces the box read-only.
    /// </summary>
    protected int m_Length;

    public CByteTextBox(TextBox BDTTextBox, Boolean ReadOnly, int Length)
      : base(BDTTextBox, "Text")
    {
      m_BDTTextBox = BDTTextBox;
      m_ByteData = new List<byte>();
      m_ReadOnly = ReadOnly;
      m_Length = Length;

      this.SetControlProperties();
      this.SetEventHandlers(true);
    }

    public CByteTextBox(TextBox BDTTextBox, Boolean ReadOnly, int Length, IControlVariable UpdateVariable)
      : base(BDTTextBox, "Text", UpdateVariable)
    {
      m_BDTTextBox = BDTTextBox;
      m_ByteData = new List<byte>();
      m_ReadOnly = ReadOnly;
      m_Length = Length;

      this.SetControlProperties();
      this.SetEventHandlers(true);
    }

    public Boolean ReadOnly
    {
      get { return m_ReadOnly; }
      set
      {
        m_ReadOnly = value;
        this.SetControlProperties();
      }
    }

    public int Length
    {
      get { return m_Length; }
      set
      {
        m_Length = value;
        this.SetControlProperties();
      }
    }

    /// <summary>
    /// Returns the live list, so edits made through it skip SizeToLength and the change event.
    /// </summary>
    public List<byte> ByteData
    {
      get { return m_ByteData; }
    }

    public void SetValue(byte Value)
    {
      m_ByteData.Clear();
      m_ByteData.Add(Value);
      this.SizeToLength();
      this.SendChangeEvent();
    }

    /// <summary>
    /// Whatever order CConversions returns is stored as given, then sized to Length.
    /// </summary>
    public void SetValue(UInt16 Value)
    {
      m_ByteData.Clear();
      m_ByteData.AddRange(CConversions.UInt16ToList(Value, true));
      this.SizeToLength();
      this.SendChangeEvent();
    }

    public void SetValue(UInt32 Value)
    {
      m_ByteData.Clear();
      m_ByteData.AddRange(CConversions.UInt32ToList(Value, true));
      this.SizeToLength();
      this.SendChangeEvent();
    }

    public void SetValue(UInt64 Value)
    {
      m_ByteData.Clear();
      m_ByteData.AddRange(CConversions.UInt64ToList(Value, true));
      this.SizeToLength();
      this.SendChangeEvent();
    }

    /// <summary>
    /// add the values to the list from MSB to LSB order.
    /// </summary>
    /// <param name="Value"></param>
    /// <param name="MSB">Whether the passed in list is in MSB(true) or LSB(false) order.</param>
    public void SetValue(List<byte> Value, Boolean MSB)
    {
      // With MSB false the input is reversed, so [0x34,0x12] is stored as [0x12,0x34].
      m_ByteData.Clear();

      if (MSB)
      {
        m_ByteData.AddRange(Value);
      }
      else
      {
        for (int Index = Value.Count - 1; Index >= 0; Index--)
        {
          m_ByteData.Add(Value[Index]);
        }
      }

      this.SizeToLength();
      this.SendChangeEvent();
    }
    /// <summary>
    /// Length at or below zero overrides the ReadOnly flag, because such a box can hold no bytes.
    /// </summary>
    protected void SetControlProperties()
    {
      m_BDTTextBox.ReadOnly = m_ReadOnly;
      if (m_Length <= 0)
      {
        m_BDTTextBox.ReadOnly = true;
      }
    }

    /// <summary>
    /// Each constructor calls this once with true; calling it twice would attach every handler
    /// twice.
    /// </summary>
    protected void SetEventHandlers(Boolean Enabled)
    {
      if (Enabled)
      {
        m_BDTTextBox.LostFocus += new EventHandler(BDTTextBox_LostFocus);
        m_BDTTextBox.Enter += new EventHandler(BDTTextBox_Enter);
        m_BDTTextBox.KeyPress += new KeyPressEventHandler(BDTTextBox_KeyPress);
        m_BDTTextBox.TextChanged += new EventHandler(BDTTextBox_TextChanged);
      }
      else
      {
        m_BDTTextBox.LostFocus -= new EventHandler(BDTTextBox_LostFocus);
        m_BDTTextBox.Enter -= new EventHandler(BDTTextBox_Enter);
        m_BDTTextBox.KeyPress -= new KeyPressEventHandler(BDTTextBox_KeyPress);
        m_BDTTextBox.TextChanged -= new EventHandler(BDTTextBox_TextChanged);
      }
    }

    protected override string GetValue()
    {
      return GetValue(m_BDTTextBox.Focused);
    }

    protected string GetValue(Boolean HasFocus)
    {
      StringBuilder Str = new StringBuilder();
      String Format;
      Boolean Started;
      // Started is already true, so every byte, leading zeros included, is appended as two hex
      // digits: [0x00,0x1F] gives "001F".
      int SelectionStart = m_BDTTextBox.SelectionStart;

      Format = "X2";
      Started = true;
      for (int Index = 0; Index < this.m_ByteData.Count; Index++)
      {
        if (this.m_ByteData[Index] > 0)
        {
          Started = true;
        }
        if (Started)
        {
          Str.Append(this.m_ByteData[Index].ToString(Format));
          Format = "X2";
        }
      }

      return Str.ToString();
    }

    protected override void SetValue(string Value)
    {
      // The bytes are rebuilt from text only; unlike the public overloads, this path raises no
      // change event.
      m_ByteData.Clear();
      //Round to nearest byte
      if (Value.Length % 2 == 1)
      {
        // An odd digit count gets a zero inserted in front, so "ABC" becomes "0ABC"
        // and parses as 0x0A, 0xBC.
        Value = Value.Insert(0, "0");
      }

      for (int Index = 0, Len = Value.Length; Index < Len; Index += 2)
      {
        // Convert.ToByte with base 16 accepts either letter case and throws FormatException on any
        // other character. An empty string adds nothing, and SizeToLength then pads to Length
        // zeros.
        this.m_ByteData.Add(Convert.ToByte(Value.Substring(Index, 2), 16));
      }
      this.SetControlProperties();
      this.SizeToLength();
    }

    /// <summary>
    /// With Length 4, [0xAB] becomes [0x00,0x00,0x00,0xAB]. With Length 0, every byte is removed.
    /// </summary>
    protected void SizeToLength()
    {
      int Count = this.m_ByteData.Count;
      if (Count < this.m_Length)
      {
        while (this.m_ByteData.Count < this.m_Length)
        {
          this.m_ByteData.Insert(0, (byte)0);
        }
      }
      else if (Count > this.m_Length)
      {
        // Long data keeps the last Length bytes and drops the leading, most significant ones,
        // so [0x12,0x34,0x56] at Length 2 becomes [0x34,0x56].
        this.m_ByteData.RemoveRange(0, (Count - m_Length));
      }
    }

    /// <summary>
    /// Entering the box replaces its text with the hex of the stored bytes.
    /// </summary>
    private void BDTTextBox_Enter(object sender, EventArgs e)
    {
      if (this.m_ReadOnly)
      {
        this.m_BDTTextBox.Text = GetValue(false);
      }
      else
      {
        this.m_BDTTextBox.Text = GetValue(true);
      }
    }

    private void BDTTextBox_TextChanged(object sender, EventArgs e)
    {
    }

    private void BDTTextBox_LostFocus(object sender, EventArgs e)
    {
      // Leaving the box re-renders the stored bytes, so the box shows normalized hex.
      this.m_BDTTextBox.Text = this.GetValue(false);
    }

    private void BDTTextBox_KeyPress(object sender, KeyPressEventArgs e)
    {
      if (!Char.IsDigit(e.KeyChar)
        && Char.ToUpper(e.KeyChar) != 'A'
        && Char.ToUpper(e.KeyChar) != 'B'
        && Char.ToUpper(e.KeyChar) != 'C'
        && Char.ToUpper(e.KeyChar) != 'D'
        && Char.ToUpper(e.KeyChar) != 'E'
        && Char.ToUpper(e.KeyChar) != 'F'
        && e.KeyChar != (char)Keys.Back)
      {
        // Handled suppresses the key, so only 0-9, a-f, A-F and backspace reach the box.
        e.Handled = true;
      }
    }
  }
}
