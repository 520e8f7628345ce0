/*
 * Shows one histogram block in a dialog and lets the user edit its security, viewability and type
 * settings and its lists of independent and dependent variable blocks. The constructor wraps
 * designer controls in byte-display helpers, and SetHistBlock copies a block's fields into them
 * and refills both lists. SetCounts brings the three count boxes back in line after each list
 * change. The Add and Modify buttons open child dialogs and put the returned objects into the
 * lists. Save builds a new block from the combo selections and list contents, and because the Save
 * button closes the dialog with OK, callers read Histogram afterwards.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Common;

namespace BDTManager
{
	/// <summary>
	/// Summary description for frmHistogramRecord.
	/// </summary>
	public class frmHistogramRecord : System.Windows.Forms.Form
	{
		private Label lblSecurity;
		private Label lblBlockSize;
		private Label lblHistID;
		private Label lblVersion;
		private Label lblID;
		private TextBox txtBlockSize;
		private TextBox txtHistID;
		private TextBox txtHeaderVersion;
		private TextBox txtHeaderID;
		private TextBox txtReserved;
		private Label lblClearSecurity;
		private ComboBox cmbClearSecurity;
		private ComboBox cmbReadSecurity;
		private Label lblReadSecurity;
		private ComboBox cmbWriteSecurity;
		private Label lblWriteSecurity;
		private ComboBox cmbViewabliity;
		private Label lblViewAbility;
		private ComboBox cmbHistType;
		private Label lblType;
		private ComboBox cmbDescription;
		private Label lblDescription;
		private Label lblDepCount;
		private Label lblIndCount;
		private TextBox txtDepCount;
		private TextBox txtIndCount;
		private ListBox lstIndependents;
		private ListBox lstDependents;
		private Label lblSubfiles;
		private TextBox txtSubfiles;
		private Button btnSave;
		private Button btnCancel;
		private Button btnIndependentDelete;
		private Button btnIndependentModify;
		private Button btnIndependentAdd;
		private Button btnDependentDelete;
		private Button btnDependentModify;
		private Button btnDependentAdd;
		private TextBox textBox1;
		private CByteTextBox m_BlockID;
		private CByteTextBox m_Version;
		private CByteTextBox m_HistogramID;
		private CByteTextBox m_BlockSize;
		private ByteComboBox m_ClearSecurity;
		private ByteComboBox m_ReadSecurity;
		private ByteComboBox m_WriteSecurity;
		private ByteComboBox m_Viewability;
		private ByteComboBox m_Type;
		private CByteTextBox m_IndependentCount;
		private CByteTextBox m_DependentCount;
		private CByteTextBox m_SubfileCount;
		/// <summary>
		/// The block on display. SetHistBlock replaces it, and Save swaps in a newly built object
		/// instead of editing the one passed in.
		/// </summary>
		private CHistogramBlock m_HistBlock;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmHistogramRecord()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			// This must run before the ByteComboBox wrappers are built, because they read
			// ClearSecurity, Type and the other properties from it; a null field here would throw.
			m_HistBlock = new CHistogramBlock();
			m_BlockID = new CByteTextBox( txtHeaderID, true, 2 );                          
			m_Version = new CByteTextBox(txtHeaderVersion, true, 2 );
			m_HistogramID = new CByteTextBox(txtHistID, false, 4 );
			m_BlockSize = new CByteTextBox(txtBlockSize, true, 2 );
			m_ClearSecurity = new ByteComboBox(cmbClearSecurity, m_HistBlock.ClearSecurity, 1 );
			m_ReadSecurity = new ByteComboBox(cmbReadSecurity, m_HistBlock.ReadSecurity, 1 );
			m_WriteSecurity = new ByteComboBox(cmbWriteSecurity, m_HistBlock.WriteSecurity, 1 );
			m_Viewability = new ByteComboBox(cmbViewabliity, m_HistBlock.Viewability, 1 );
			m_Type = new ByteComboBox(cmbHistType, m_HistBlock.Type, 1 );
			m_IndependentCount = new CByteTextBox(txtIndCount, true, 1 );
			m_DependentCount = new CByteTextBox(txtDepCount, true, 1 );
			m_SubfileCount = new CByteTextBox(txtSubfiles, true, 1 );
			// Loads the default block's values so the form starts out filled in.
			SetHistBlock(m_HistBlock);
			SetCounts();
		}


		public void SetHistBlock( CHistogramBlock HistBlock )
		{
			m_HistBlock = HistBlock;
			m_BlockID.SetValue(m_HistBlock.BlockID );
			m_Version.SetValue(m_HistBlock.RecordVersionID );
			m_HistogramID.SetValue(m_HistBlock.RecordID );
			// An unchecked cast to ushort keeps only the low 16 bits if BlockSize is wider.
			m_BlockSize.SetValue((ushort)m_HistBlock.BlockSize);
			m_ClearSecurity.SetValue(m_HistBlock.ClearSecurity );
			m_ReadSecurity.SetValue(m_HistBlock.ReadSecurity );
			m_WriteSecurity.SetValue(m_HistBlock.WriteSecurity );
			m_Viewability.SetValue(m_HistBlock.Viewability );
			m_Type.SetValue(m_HistBlock.Type );
			// Clearing first means a second call, such as through the Histogram setter, replaces
			// the list contents instead of adding to them.
			lstIndependents.Items.Clear();
			lstDependents.Items.Clear();
			for( int I=0; I<m_HistBlock.Independents.Count; I++ )
			{
				lstIndependents.Items.Add(m_HistBlock.Independents[I] );
			}
			for( int I=0; I<m_HistBlock.Dependents.Count; I++ )
			{
				lstDependents.Items.Add(m_HistBlock.Dependents[I] );
			}
			// The count boxes are derived from the list item counts, not from any block field.
			SetCounts();
		}
		/// <summary>
		/// The histogram block shown by this form.
		/// </summary>
		public CHistogramBlock Histogram
		{
			get
			{
				return m_HistBlock;
			}
			set
			{
				SetHistBlock( value );
			}
		}
		private void btnIndependentAdd_Click(object sender, System.EventArgs e)
		{
			frmIndependentDimensionBlock frm = new frmIndependentDimensionBlock();
			// The new dimension takes the ID one past the current count, so with two items listed
			// it gets 3, its 1-based position once appended.
			frm.IndependentVar.DimensionID = (byte)( lstIndependents.Items.Count + 1 );
			frm.SetIndependentBlock(frm.IndependentVar);
			// On Cancel nothing is added and the counts stay as they were.
			if( frm.ShowDialog() == DialogResult.OK )
			{
				lstIndependents.Items.Add( frm.IndependentVar );
				SetCounts();
			}
		}

		private void btnIndependentModify_Click(object sender, System.EventArgs e)
		{
			if( ( lstIndependents.SelectedIndex >=0 ) &&
				( lstIndependents.SelectedIndex < lstIndependents.Items.Count ) )
				{
				frmIndependentDimensionBlock frm = new frmIndependentDimensionBlock();
				frm.IndependentVar = (CIndependentVarBlock)lstIndependents.SelectedItem;
				// Before editing, the selected item's DimensionID is reset to its 1-based list
				// position, so index 0 gives 1.
				frm.IndependentVar.DimensionID = (byte)( lstIndependents.SelectedIndex + 1 );
				frm.SetIndependentBlock(frm.IndependentVar);
				if( frm.ShowDialog() == DialogResult.OK )
				{
					// The slot is overwritten in place; the count does not change, so SetCounts is
					// not needed here.
					lstIndependents.Items[lstIndependents.SelectedIndex] = frm.IndependentVar;
				}
			}
		}

		private void btnIndependentDelete_Click(object sender, System.EventArgs e)
		{
			if( ( lstIndependents.SelectedIndex >=0 ) &&
				( lstIndependents.SelectedIndex < lstIndependents.Items.Count ) )
			{
				// Later items shift up without their DimensionIDs changing; Save renumbers them by
				// position.
				lstIndependents.Items.RemoveAt(lstIndependents.SelectedIndex );
				SetCounts();
			}
		}

		private void btnDependentAdd_Click(object sender, System.EventArgs e)
		{
			frmDependentBlock frm = new frmDependentBlock();
			if( frm.ShowDialog() == DialogResult.OK )
			{
				lstDependents.Items.Add(frm.DependentVar );
				SetCounts();
			}
		}

		private void btnDependentModify_Click(object sender, System.EventArgs e)
		{
			if( ( lstDependents.SelectedIndex >=0 ) &&
				( lstDependents.SelectedIndex < lstDependents.Items.Count ) )
			{
				frmDependentBlock frm = new frmDependentBlock();
				frm.DependentVar = (CDependentVarBlock)lstDependents.SelectedItem;
				if( frm.ShowDialog() == DialogResult.OK )
				{
					lstDependents.Items[lstDependents.SelectedIndex] = frm.DependentVar;
					SetCounts();
				}
			}
		}

		private void btnDependentDelete_Click(object sender, System.EventArgs e)
		{
			if( ( lstDependents.SelectedIndex >=0 ) &&
				( lstDependents.SelectedIndex < lstDependents.Items.Count ) )
			{
				lstDependents.Items.RemoveAt(lstDependents.SelectedIndex );
				SetCounts();
			}
		}

		private void btnSave_Click( object sender, System.EventArgs e )
		{
			// Each combo's SelectedItem is unboxed to its enum, so a combo with nothing selected
			// gives null and the cast throws before the block is built. The histogram ID bytes are
			// packed into a uint by CConversions.ListToUInt32.
			m_HistBlock = new CHistogramBlock(CConversions.ListToUInt32(m_HistogramID.ByteData,true),
				(Common.Enums.Security)cmbClearSecurity.SelectedItem,
				(Common.Enums.Security)cmbReadSecurity.SelectedItem,
				(Common.Enums.Security)cmbWriteSecurity.SelectedItem,
				(Common.Enums.HistogramViewability)cmbViewabliity.SelectedItem,
				(Common.Enums.HistogramType)cmbHistType.SelectedItem,
				0);
			for( int I=0; I<lstIndependents.Items.Count; )
			{
				m_HistBlock.Independents.Add((CIndependentVarBlock)lstIndependents.Items[I] );
				m_HistBlock.Independents[I].DimensionID = (byte)(++I);
			}
			// Dependents are copied in list order without renumbering.
			for( int I=0; I<lstDependents.Items.Count; I++ )
			{
				m_HistBlock.Dependents.Add((CDependentVarBlock)lstDependents.Items[I] );
			}
		}
		/// <summary>
		/// Each count is cast to byte, so 256 items would show as 0. The subfile count is the sum
		/// of both lists, for example 2 independents and 3 dependents give 5.
		/// </summary>
		private void SetCounts()
		{
			m_IndependentCount.SetValue((byte)lstIndependents.Items.Count );
			m_DependentCount.SetValue((byte)lstDependents.Items.Count );
			m_SubfileCount.SetValue((byte)(lstIndependents.Items.Count+lstDependents.Items.Count));
		}
		/// <summary>
		/// Clean up any resources
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// The designer container is disposed only on an explicit Dispose, not during
			// finalization.
			if (disposing)
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblSecurity = new System.Windows.Forms.Label();
			this.lblBlockSize = new System.Windows.Forms.Label();
			this.lblHistID = new System.Windows.Forms.Label();
			this.lblVersion = new System.Windows.Forms.Label();
			this.lblID = new System.Windows.Forms.Label();
			this.txtBlockSize = new System.Windows.Forms.TextBox();
			this.txtHistID = new System.Windows.Forms.TextBox();
			this.txtHeaderVersion = new System.Windows.Forms.TextBox();
			this.txtHeaderID = new System.Windows.Forms.TextBox();
			this.txtReserved = new System.Windows.Forms.TextBox();
			this.lblClearSecurity = new System.Windows.Forms.Label();
			this.cmbClearSecurity = new System.Windows.Forms.ComboBox();
			this.cmbReadSecurity = new System.Windows.Forms.ComboBox();
			this.lblReadSecurity = new System.Windows.Forms.Label();
			this.cmbWriteSecurity = new System.Windows.Forms.ComboBox();
			this.lblWriteSecurity = new System.Windows.Forms.Label();
			this.cmbViewabliity = new System.Windows.Forms.ComboBox();
			this.lblViewAbility = new System.Windows.Forms.Label();
			this.cmbHistType = new System.Windows.Forms.ComboBox();
			this.lblType = new System.Windows.Forms.Label();
			this.cmbDescription = new System.Windows.Forms.ComboBox();
			this.lblDescription = new System.Windows.Forms.Label();
			this.lblDepCount = new System.Windows.Forms.Label();
			this.lblIndCount = new System.Windows.Forms.Label();
			this.txtDepCount = new System.Windows.Forms.TextBox();
			this.txtIndCount = new System.Windows.Forms.TextBox();
			this.lstIndependents = new System.Windows.Forms.ListBox();
			this.lstDependents = new System.Windows.Forms.ListBox();
			this.lblSubfiles = new System.Windows.Forms.Label();
			this.txtSubfiles = new System.Windows.Forms.TextBox();
			this.btnSave = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnIndependentDelete = new System.Windows.Forms.Button();
			this.btnIndependentModify = new System.Windows.Forms.Button();
			this.btnIndependentAdd = new System.Windows.Forms.Button();
			this.btnDependentDelete = new System.Windows.Forms.Button();
			this.btnDependentModify = new System.Windows.Forms.Button();
			this.btnDependentAdd = new System.Windows.Forms.Button();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// lblSecurity
			// 
			this.lblSecurity.AutoSize = true;
			this.lblSecurity.Location = new System.Drawing.Point(9, 84);
			this.lblSecurity.Name = "lblSecurity";
			this.lblSecurity.Size = new System.Drawing.Size(53, 13);
			this.lblSecurity.TabIndex = 23;
			this.lblSecurity.Text = "Reserved";
			// 
			// lblBlockSize
			// 
			this.lblBlockSize.AutoSize = true;
			this.lblBlockSize.Location = new System.Drawing.Point(402, 21);
			this.lblBlockSize.Name = "lblBlockSize";
			this.lblBlockSize.Size = new System.Drawing.Size(57, 13);
			this.lblBlockSize.TabIndex = 22;
			this.lblBlockSize.Text = "Block Size";
			// 
			// lblHistID
			// 
			this.lblHistID.AutoSize = true;
			this.lblHistID.Location = new System.Drawing.Point(252, 21);
			this.lblHistID.Name = "lblHistID";
			this.lblHistID.Size = new System.Drawing.Size(65, 13);
			this.lblHistID.TabIndex = 21;
			this.lblHistID.Text = "HistogramID";
			// 
			// lblVersion
			// 
			this.lblVersion.AutoSize = true;
			this.lblVersion.Location = new System.Drawing.Point(124, 18);
			this.lblVersion.Name = "lblVersion";
			this.lblVersion.Size = new System.Drawing.Size(42, 13);
			this.lblVersion.TabIndex = 20;
			this.lblVersion.Text = "Version";
			// 
			// lblID
			// 
			this.lblID.AutoSize = true;
			this.lblID.Location = new System.Drawing.Point(9, 18);
			this.lblID.Name = "lblID";
			this.lblID.Size = new System.Drawing.Size(34, 13);
			this.lblID.TabIndex = 19;
			this.lblID.Text = "Block";
			// 
			// txtBlockSize
			// 
			this.txtBlockSize.Location = new System.Drawing.Point(405, 37);
			this.txtBlockSize.Name = "txtBlockSize";
			this.txtBlockSize.ReadOnly = true;
			this.txtBlockSize.Size = new System.Drawing.Size(68, 20);
			this.txtBlockSize.TabIndex = 16;
			// 
			// txtHistID
			// 
			this.txtHistID.Location = new System.Drawing.Point(255, 37);
			this.txtHistID.Name = "txtHistID";
			this.txtHistID.ReadOnly = true;
			this.txtHistID.Size = new System.Drawing.Size(68, 20);
			this.txtHistID.TabIndex = 15;
			// 
			// txtHeaderVersion
			// 
			this.txtHeaderVersion.Location = new System.Drawing.Point(127, 37);
			this.txtHeaderVersion.Name = "txtHeaderVersion";
			this.txtHeaderVersion.ReadOnly = true;
			this.txtHeaderVersion.Size = new System.Drawing.Size(42, 20);
			this.txtHeaderVersion.TabIndex = 14;
			// 
			// txtHeaderID
			// 
			this.txtHeaderID.Location = new System.Drawing.Point(12, 37);
			this.txtHeaderID.Name = "txtHeaderID";
			this.txtHeaderID.ReadOnly = true;
			this.txtHeaderID.Size = new System.Drawing.Size(36, 20);
			this.txtHeaderID.TabIndex = 13;
			this.txtHeaderID.Text = "C180";
			// 
			// txtReserved
			// 
			this.txtReserved.Location = new System.Drawing.Point(12, 100);
			this.txtReserved.Name = "txtReserved";
			this.txtReserved.ReadOnly = true;
			this.txtReserved.Size = new System.Drawing.Size(50, 20);
			this.txtReserved.TabIndex = 24;
			// 
			// lblClearSecurity
			// 
			this.lblClearSecurity.AutoSize = true;
			this.lblClearSecurity.Location = new System.Drawing.Point(81, 84);
			this.lblClearSecurity.Name = "lblClearSecurity";
			this.lblClearSecurity.Size = new System.Drawing.Size(72, 13);
			this.lblClearSecurity.TabIndex = 25;
			this.lblClearSecurity.Text = "Clear Security";
			// 
			// cmbClearSecurity
			// 
			this.cmbClearSecurity.FormattingEnabled = true;
			this.cmbClearSecurity.Location = new System.Drawing.Point(84, 99);
			this.cmbClearSecurity.Name = "cmbClearSecurity";
			this.cmbClearSecurity.Size = new System.Drawing.Size(112, 21);
			this.cmbClearSecurity.TabIndex = 26;
			// 
			// cmbReadSecurity
			// 
			this.cmbReadSecurity.FormattingEnabled = true;
			this.cmbReadSecurity.Location = new System.Drawing.Point(219, 99);
			this.cmbReadSecurity.Name = "cmbReadSecurity";
			this.cmbReadSecurity.Size = new System.Drawing.Size(112, 21);
			this.cmbReadSecurity.TabIndex = 28;
			// 
			// lblReadSecurity
			// 
			this.lblReadSecurity.AutoSize = true;
			this.lblReadSecurity.Location = new System.Drawing.Point(216, 84);
			this.lblReadSecurity.Name = "lblReadSecurity";
			this.lblReadSecurity.Size = new System.Drawing.Size(74, 13);
			this.lblReadSecurity.TabIndex = 27;
			this.lblReadSecurity.Text = "Read Security";
			// 
			// cmbWriteSecurity
			// 
			this.cmbWriteSecurity.FormattingEnabled = true;
			this.cmbWriteSecurity.Location = new System.Drawing.Point(361, 99);
			this.cmbWriteSecurity.Name = "cmbWriteSecurity";
			this.cmbWriteSecurity.Size = new System.Drawing.Size(112, 21);
			this.cmbWriteSecurity.TabIndex = 30;
			// 
			// lblWriteSecurity
			// 
			this.lblWriteSecurity.AutoSize = true;
			this.lblWriteSecurity.Location = new System.Drawing.Point(358, 84);
			this.lblWriteSecurity.Name = "lblWriteSecurity";
			this.lblWriteSecurity.Size = new System.Drawing.Size(73, 13);
			this.lblWriteSecurity.TabIndex = 29;
			this.lblWriteSecurity.Text = "Write Security";
			// 
			// cmbViewabliity
			// 
			this.cmbViewabliity.FormattingEnabled = true;
			this.cmbViewabliity.Location = new System.Drawing.Point(12, 160);
			this.cmbViewabliity.Name = "cmbViewabliity";
			this.cmbViewabliity.Size = new System.Drawing.Size(112, 21);
			this.cmbViewabliity.TabIndex = 32;
			// 
			// lblViewAbility
			// 
			this.lblViewAbility.AutoSize = true;
			this.lblViewAbility.Location = new System.Drawing.Point(9, 145);
			this.lblViewAbility.Name = "lblViewAbility";
			this.lblViewAbility.Size = new System.Drawing.Size(56, 13);
			this.lblViewAbility.TabIndex = 31;
			this.lblViewAbility.Text = "Viewability";
			// 
			// cmbHistType
			// 
			this.cmbHistType.FormattingEnabled = true;
			this.cmbHistType.Location = new System.Drawing.Point(155, 160);
			this.cmbHistType.Name = "cmbHistType";
			this.cmbHistType.Size = new System.Drawing.Size(78, 21);
			this.cmbHistType.TabIndex = 34;
			// 
			// lblType
			// 
			this.lblType.AutoSize = true;
			this.lblType.Location = new System.Drawing.Point(152, 145);
			this.lblType.Name = "lblType";
			this.lblType.Size = new System.Drawing.Size(81, 13);
			this.lblType.TabIndex = 33;
			this.lblType.Text = "Histogram Type";
			// 
			// cmbDescription
			// 
			this.cmbDescription.FormattingEnabled = true;
			this.cmbDescription.Location = new System.Drawing.Point(255, 160);
			this.cmbDescription.Name = "cmbDescription";
			this.cmbDescription.Size = new System.Drawing.Size(218, 21);
			this.cmbDescription.TabIndex = 36;
			// 
			// lblDescription
			// 
			this.lblDescription.AutoSize = true;
			this.lblDescription.Location = new System.Drawing.Point(252, 145);
			this.lblDescription.Name = "lblDescription";
			this.lblDescription.Size = new System.Drawing.Size(60, 13);
			this.lblDescription.TabIndex = 35;
			this.lblDescription.Text = "Description";
			// 
			// lblDepCount
			// 
			this.lblDepCount.AutoSize = true;
			this.lblDepCount.Location = new System.Drawing.Point(279, 201);
			this.lblDepCount.Name = "lblDepCount";
			this.lblDepCount.Size = new System.Drawing.Size(91, 13);
			this.lblDepCount.TabIndex = 40;
			this.lblDepCount.Text = "Dependent Count";
			// 
			// lblIndCount
			// 
			this.lblIndCount.AutoSize = true;
			this.lblIndCount.Location = new System.Drawing.Point(12, 201);
			this.lblIndCount.Name = "lblIndCount";
			this.lblIndCount.Size = new System.Drawing.Size(98, 13);
			this.lblIndCount.TabIndex = 39;
			this.lblIndCount.Text = "Independent Count";
			// 
			// txtDepCount
			// 
			this.txtDepCount.Location = new System.Drawing.Point(282, 217);
			this.txtDepCount.Name = "txtDepCount";
			this.txtDepCount.ReadOnly = true;
			this.txtDepCount.Size = new System.Drawing.Size(111, 20);
			this.txtDepCount.TabIndex = 38;
			// 
			// txtIndCount
			// 
			this.txtIndCount.Location = new System.Drawing.Point(12, 220);
			this.txtIndCount.Name = "txtIndCount";
			this.txtIndCount.ReadOnly = true;
			this.txtIndCount.Size = new System.Drawing.Size(98, 20);
			this.txtIndCount.TabIndex = 37;
			// 
			// lstIndependents
			// 
			this.lstIndependents.FormattingEnabled = true;
			this.lstIndependents.Location = new System.Drawing.Point(12, 246);
			this.lstIndependents.Name = "lstIndependents";
			this.lstIndependents.Size = new System.Drawing.Size(204, 95);
			this.lstIndependents.TabIndex = 41;
			// 
			// lstDependents
			// 
			this.lstDependents.FormattingEnabled = true;
			this.lstDependents.Location = new System.Drawing.Point(282, 246);
			this.lstDependents.Name = "lstDependents";
			this.lstDependents.Size = new System.Drawing.Size(191, 95);
			this.lstDependents.TabIndex = 42;
			// 
			// lblSubfiles
			// 
			this.lblSubfiles.AutoSize = true;
			this.lblSubfiles.Location = new System.Drawing.Point(179, 354);
			this.lblSubfiles.Name = "lblSubfiles";
			this.lblSubfiles.Size = new System.Drawing.Size(70, 13);
			this.lblSubfiles.TabIndex = 44;
			this.lblSubfiles.Text = "Subfile Count";
			// 
			// txtSubfiles
			// 
			this.txtSubfiles.Location = new System.Drawing.Point(182, 370);
			this.txtSubfiles.Name = "txtSubfiles";
			this.txtSubfiles.ReadOnly = true;
			this.txtSubfiles.Size = new System.Drawing.Size(111, 20);
			this.txtSubfiles.TabIndex = 43;
			// 
			// btnSave
			// 
			this.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnSave.Location = new System.Drawing.Point(184, 422);
			this.btnSave.Name = "btnSave";
			this.btnSave.Size = new System.Drawing.Size(75, 23);
			this.btnSave.TabIndex = 45;
			this.btnSave.Text = "Save";
			this.btnSave.UseVisualStyleBackColor = true;
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(282, 422);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 46;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// btnIndependentDelete
			// 
			this.btnIndependentDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnIndependentDelete.Location = new System.Drawing.Point(222, 323);
			this.btnIndependentDelete.Name = "btnIndependentDelete";
			this.btnIndependentDelete.Size = new System.Drawing.Size(54, 20);
			this.btnIndependentDelete.TabIndex = 49;
			this.btnIndependentDelete.Text = "Delete";
			this.btnIndependentDelete.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.btnIndependentDelete.UseVisualStyleBackColor = true;
			this.btnIndependentDelete.Click += new System.EventHandler(this.btnIndependentDelete_Click);
			// 
			// btnIndependentModify
			// 
			this.btnIndependentModify.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnIndependentModify.Location = new System.Drawing.Point(222, 272);
			this.btnIndependentModify.Name = "btnIndependentModify";
			this.btnIndependentModify.Size = new System.Drawing.Size(54, 20);
			this.btnIndependentModify.TabIndex = 48;
			this.btnIndependentModify.Text = "Modify";
			this.btnIndependentModify.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.btnIndependentModify.UseVisualStyleBackColor = true;
			this.btnIndependentModify.Click += new System.EventHandler(this.btnIndependentModify_Click);
			// 
			// btnIndependentAdd
			// 
			this.btnIndependentAdd.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnIndependentAdd.Location = new System.Drawing.Point(222, 246);
			this.btnIndependentAdd.Name = "btnIndependentAdd";
			this.btnIndependentAdd.Size = new System.Drawing.Size(54, 20);
			this.btnIndependentAdd.TabIndex = 47;
			this.btnIndependentAdd.Text = "Add";
			this.btnIndependentAdd.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.btnIndependentAdd.UseVisualStyleBackColor = true;
			this.btnIndependentAdd.Click += new System.EventHandler(this.btnIndependentAdd_Click);
			// 
			// btnDependentDelete
			// 
			this.btnDependentDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnDependentDelete.Location = new System.Drawing.Point(479, 323);
			this.btnDependentDelete.Name = "btnDependentDelete";
			this.btnDependentDelete.Size = new System.Drawing.Size(54, 20);
			this.btnDependentDelete.TabIndex = 52;
			this.btnDependentDelete.Text = "Delete";
			this.btnDependentDelete.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.btnDependentDelete.UseVisualStyleBackColor = true;
			this.btnDependentDelete.Click += new System.EventHandler(this.btnDependentDelete_Click);
			// 
			// btnDependentModify
			// 
			this.btnDependentModify.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnDependentModify.Location = new System.Drawing.Point(479, 272);
			this.btnDependentModify.Name = "btnDependentModify";
			this.btnDependentModify.Size = new System.Drawing.Size(54, 20);
			this.btnDependentModify.TabIndex = 51;
			this.btnDependentModify.Text = "Modify";
			this.btnDependentModify.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.btnDependentModify.UseVisualStyleBackColor = true;
			this.btnDependentModify.Click += new System.EventHandler(this.btnDependentModify_Click);
			// 
			// btnDependentAdd
			// 
			this.btnDependentAdd.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnDependentAdd.Location = new System.Drawing.Point(479, 246);
			this.btnDependentAdd.Name = "btnDependentAdd";
			this.btnDependentAdd.Size = new System.Drawing.Size(54, 20);
			this.btnDependentAdd.TabIndex = 50;
			this.btnDependentAdd.Text = "Add";
			this.btnDependentAdd.TextAlign = System.Drawing.ContentAlignment.TopCenter;
			this.btnDependentAdd.UseVisualStyleBackColor = true;
			this.btnDependentAdd.Click += new System.EventHandler(this.btnDependentAdd_Click);
			// 
			// textBox1
			// 
			this.textBox1.Location = new System.Drawing.Point(428, 369);
			this.textBox1.Name = "textBox1";
			this.textBox1.Size = new System.Drawing.Size(100, 20);
			this.textBox1.TabIndex = 53;
			// 
			// frmHistogramRecord
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(548, 457);
			this.Controls.Add(this.textBox1);
			this.Controls.Add(this.btnDependentDelete);
			this.Controls.Add(this.btnDependentModify);
			this.Controls.Add(this.btnDependentAdd);
			this.Controls.Add(this.btnIndependentDelete);
			this.Controls.Add(this.btnIndependentModify);
			this.Controls.Add(this.btnIndependentAdd);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnSave);
			this.Controls.Add(this.lblSubfiles);
			this.Controls.Add(this.txtSubfiles);
			this.Controls.Add(this.lstDependents);
			this.Controls.Add(this.lstIndependents);
			this.Controls.Add(this.lblDepCount);
			this.Controls.Add(this.lblIndCount);
			this.Controls.Add(this.txtDepCount);
			this.Controls.Add(this.txtIndCount);
			this.Controls.Add(this.cmbDescription);
			this.Controls.Add(this.lblDescription);
			this.Controls.Add(this.cmbHistType);
			this.Controls.Add(this.lblType);
			this.Controls.Add(this.cmbViewabliity);
			this.Controls.Add(this.lblViewAbility);
			this.Controls.Add(this.cmbWriteSecurity);
			this.Controls.Add(this.lblWriteSecurity);
			this.Controls.Add(this.cmbReadSecurity);
			this.Controls.Add(this.lblReadSecurity);
			this.Controls.Add(this.cmbClearSecurity);
			this.Controls.Add(this.lblClearSecurity);
			this.Controls.Add(this.txtReserved);
			this.Controls.Add(this.lblSecurity);
			this.Controls.Add(this.lblBlockSize);
			this.Controls.Add(this.lblHistID);
			this.Controls.Add(this.lblVersion);
			this.Controls.Add(this.lblID);
			this.Controls.Add(this.txtBlockSize);
			this.Controls.Add(this.txtHistID);
			this.Controls.Add(this.txtHeaderVersion);
			this.Controls.Add(this.txtHeaderID);
			this.Name = "frmHistogramRecord";
			this.Text = "HistogramRecord";
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
