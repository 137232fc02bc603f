/*
 * Lets the user pick one capture device from the DLLs in the CaptureDevices folder next to the
 * program, and choose whether card swipe starts automatically. On Load or Refresh Devices,
 * LoadSettingsView loads each DLL as an IDevice through reflection, lists it as "ID - Name", and
 * fills a map from device ID to file name. btnOk_Click turns the checked item back into a file
 * through that map and reloads the device. It then saves the file name and the flags through
 * property setters that persist at once. It raises CaptureDeviceSet, ShowCaptureDeviceSet and
 * UserSettingsSet in that order, then closes.
 */
#region

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using DeviceCL;
using BrimeVia.Forms.Properties;

#endregion

namespace BrimeVia.Forms
{
	public class ApplicationSettings : BaseForms.Dialogs.BaseMessageDialogTall
	{
		#region important members

		/// <summary>
		/// File names are appended straight to this path, so it keeps its trailing backslash.
		/// </summary>
		private readonly string
			f_AvailableCaptureDevicesDirectory = AppDomain.CurrentDomain.BaseDirectory + @"CaptureDevices\";

		/// <summary>
		/// Maps a device ID to its file name relative to the devices folder. LoadSettingsView
		/// writes it and btnOk_Click reads it, so OK only resolves items listed by the last scan.
		/// </summary>
		private Dictionary<string, string> f_AvailableCaptureDevices;
		/// <summary>
		/// Set only by btnOk_Click: to the loaded device, or to null when nothing is checked.
		/// </summary>
		private IDevice f_CurrentCaptureDevice;

		#endregion

		#region designer members

		private IContainer components = null;
		private BaseControls.TabControl tabControl1;
		private TabPage tabPage1;
		private GroupBox groupBox1;
		private LinkLabel lnkRefreshDevices;
		private CheckedListBox lstSupportedDevices;
		private GroupBox groupBox2;
		private BaseControls.CheckBox chkShowCaptureDevicePrompt;
		private Label label1;

		#endregion

		#region events

		/// <summary>
		/// Receives the newly loaded device, or null when the user cleared the selection.
		/// </summary>
		public event d_CaptureDeviceSetEventHandler CaptureDeviceSet;
		public event d_ShowCaptureDeviceSetEventHandler ShowCaptureDeviceSet;
		public event d_SettingsSetByUserEventHandler UserSettingsSet;

		#endregion

		#region properties

		protected Dictionary<string, string> AvailableCaptureDevices
		{
			get
			{
				return f_AvailableCaptureDevices;
			}

			set
			{
				f_AvailableCaptureDevices = value;
			}
		}

		public string CurrentCaptureDeviceFilePath
		{
			get
			{
				return Settings.Default.CurrentCaptureDeviceFilePath;
			}
			// Every setter saves immediately, so each assignment in btnOk_Click persists on its
			// own.
			set
			{
				Settings.Default.CurrentCaptureDeviceFilePath = value;
				Settings.Default.Save();
			}
		}

		public IDevice CurrentCaptureDevice
		{
			get
			{
				// Until a device is assigned, each read loads a fresh instance from the saved
				// path. An empty path gives null.
				if (f_CurrentCaptureDevice == null)
				{
					if (CurrentCaptureDeviceFilePath.Length > 0)
						return LoadCaptureDevice(CurrentCaptureDeviceFilePath);
					return null;
				}

				else

					return f_CurrentCaptureDevice;
			}
			set
			{
				f_CurrentCaptureDevice = value;
			}
		}

		public bool ShowCaptureDevicePromptOnLoad
		{
			get
			{
				return Settings.Default.ShowCaptureDevicePromptOnLoad;
			}
			set
			{
				Settings.Default.ShowCaptureDevicePromptOnLoad = value;
				Settings.Default.Save();
			}
		}

		public bool SettingsHaveBeenSetByUser
		{
			get
			{
				return Settings.Default.SettingsHaveBeenSetByUser;
			}
			set
			{
				Settings.Default.SettingsHaveBeenSetByUser = value;
				Settings.Default.Save();
			}
		}

		#endregion

		#region constructors

		public ApplicationSettings()
		{
			InitializeComponent();

			// Created here, before Load, because LoadSettingsView calls Clear on it.
			AvailableCaptureDevices = new Dictionary<string, string>();
		}

		#endregion

		#region event handlers

		private void ApplicationSettings_Load(object sender, EventArgs e)
		{
			LoadSettingsView();
		}

		/// <summary>
		/// ItemCheck fires before the new state is applied, so CheckedIndices still holds the
		/// previously checked item. Unchecking it keeps at most one device checked.
		/// </summary>
		private void lstSupportedDevices_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			if (e.NewValue == CheckState.Checked)
			{
				if (lstSupportedDevices.CheckedItems.Count > 0)
				{
					for (int i = 0; i < lstSupportedDevices.Items.Count; i++)
					{
						// Example: item 2 is checked and the user checks item 0. The loop reaches
						// i = 2 and unchecks it, then item 0 becomes checked. That nested
						// SetItemChecked raises ItemCheck with Unchecked, which this handler
						// ignores.
						if (lstSupportedDevices.CheckedIndices[0] == i)
						{
							lstSupportedDevices.SetItemChecked(i, false);
							break;
						}
					}
				}
			}
		}

		private void lnkRefreshDevices_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
		{
			LoadSettingsView();
		}

		private void btnOk_Click(object sender, EventArgs e)
		{
			try
			{
				if (lstSupportedDevices.CheckedItems.Count > 0)
				{
					string selectedStr = lstSupportedDevices.CheckedItems[0].ToString();
					// Items read "ID - Name", so the ID is the text before the first '-'; "42 -
					// Reader" gives "42".
					string deviceId = selectedStr.Split('-')[0].Trim();

					// A key missing from the map throws KeyNotFoundException. The catch below
					// shows it, nothing is saved, and the dialog stays open.
					string filePath = f_AvailableCaptureDevices[deviceId];

					var captureDevice = LoadCaptureDevice(filePath);

					if (captureDevice != null)
					{
						CurrentCaptureDevice = captureDevice;
						CurrentCaptureDeviceFilePath = filePath;
						OnCaptureDeviceSet(captureDevice);
					}

					else
					{
						// Throwing skips the flag saves and Close. The dialog stays open with the
						// error shown.
						throw new Exception("Could not load Capture Device Interface.");
					}
				}

				else
				{
					// set it to nothing after saving
					CurrentCaptureDeviceFilePath = string.Empty;
					CurrentCaptureDevice = null;
					OnCaptureDeviceSet(null);
				}

				// Saved in both branches, after the device choice. A failure in the device branch
				// leaves the earlier saved flags untouched.
				ShowCaptureDevicePromptOnLoad = chkShowCaptureDevicePrompt.Checked;
				OnShowCaptureDeviceSet(chkShowCaptureDevicePrompt.Checked);

				SettingsHaveBeenSetByUser = true;
				OnUserSettingsSet(true);
				Close();
			}
			catch (Exception ex)
			{
				// The device path may already be saved when a later step fails, because each
				// setter persists on its own.
				MessageBox.Show(ex.ToString());
			}
		}

		#endregion

		#region methods

		protected virtual void OnCaptureDeviceSet(IDevice selectedDevice)
		{
			if (CaptureDeviceSet != null)
				CaptureDeviceSet(selectedDevice);
		}

		protected virtual void OnShowCaptureDeviceSet(bool shouldShow)
		{
			if (ShowCaptureDeviceSet != null)
				ShowCaptureDeviceSet(shouldShow);
		}

		protected virtual void OnUserSettingsSet(bool SettingsSet)
		{
			if (UserSettingsSet != null)
				UserSettingsSet(SettingsSet);
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			Close();
		}

		private void LoadSettingsView()
		{
			// Declared outside the loop so the finally block can reach them.
			IDevice captureDevice = null;
			FileInfo fileInfo = null;
			bool isChecked = false;

			try
			{
				// Both are cleared so that Refresh Devices rebuilds the list and the map without
				// duplicates.
				lstSupportedDevices.Items.Clear();
				AvailableCaptureDevices.Clear();

				if (Directory.Exists(f_AvailableCaptureDevicesDirectory))
				{
					// Subfolders are searched, but LoadCaptureDevice is given only the bare file
					// name and looks in the top folder. A DLL found only in a subfolder therefore
					// returns null and is not listed.
					string[] files = Directory.GetFiles(f_AvailableCaptureDevicesDirectory, @"*.dll", SearchOption.AllDirectories);

					foreach (var file in files)
					{
						fileInfo = new FileInfo(file);

						// A DLL that is no device (no type named after the file) skips only itself.
						try
						{
							captureDevice = LoadCaptureDevice(fileInfo.Name);
						}
						catch (Exception)
						{
							continue;
						}

						if (captureDevice != null)
						{
							// The saved value is a bare file name, so it is compared to the file
							// name, not the full path.
							isChecked = fileInfo.Name == CurrentCaptureDeviceFilePath;
							lstSupportedDevices.Items.Add(captureDevice.DeviceID() + @" - " + captureDevice.DeviceName(), isChecked);
							// A duplicate device ID throws here, and the empty catch ends the scan
							// with only the entries added so far.
							AvailableCaptureDevices.Add(captureDevice.DeviceID(), fileInfo.Name);
						}
					}
				}

				// Also runs when the folder is missing, so the checkbox still shows the saved
				// value. If a duplicate ID threw earlier, this is skipped and the checkbox keeps
				// its default.
				chkShowCaptureDevicePrompt.Checked = Settings.Default.ShowCaptureDevicePromptOnLoad;
				SettingsHaveBeenSetByUser = Settings.Default.SettingsHaveBeenSetByUser;
			}
			catch (Exception)
			{
			}
			finally
			{
				if (captureDevice != null)
					captureDevice = null;

				if (fileInfo != null)
					fileInfo = null;
			}
		}

		private IDevice LoadCaptureDevice(string assemblyName)
		{
			// Takes a file name relative to the devices folder, the same form stored in
			// CurrentCaptureDeviceFilePath. Returns null when that file is not there.
			if (File.Exists(f_AvailableCaptureDevicesDirectory + assemblyName))
			{
				Assembly DLL = Assembly.LoadFrom(f_AvailableCaptureDevicesDirectory + assemblyName);

				// The type name is the file name without ".dll", matched ignoring case;
				// "Acme.Reader.dll" must contain type "Acme.Reader". Without a match this throws.
				Type type = DLL.GetType(assemblyName.Replace(@".dll", ""), true, true);

				// CreateInstance uses the type's public parameterless constructor. If the type
				// does not implement IDevice, the cast throws, and the per-file catch in
				// LoadSettingsView skips that DLL.
				IDevice instance = (IDevice)DLL.CreateInstance(type.FullName);

				if (instance != null)
				{
					return instance;
				}
			}

			return null;
		}

		#endregion

		#region designer

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Besides layout, this wires the Click, ItemCheck, LinkClicked and Load handlers, so those
		/// methods run only through these subscriptions. btnOk and btnCancel come from the base
		/// dialog. CheckOnClick makes one click toggle an item, which fires ItemCheck.
		/// </summary>
		private void InitializeComponent()
		{
			tabControl1 = new BaseControls.TabControl();
			tabPage1 = new TabPage();
			groupBox2 = new GroupBox();
			label1 = new Label();
			chkShowCaptureDevicePrompt = new BaseControls.CheckBox();
			groupBox1 = new GroupBox();
			lnkRefreshDevices = new LinkLabel();
			lstSupportedDevices = new CheckedListBox();
			tabControl1.SuspendLayout();
			tabPage1.SuspendLayout();
			groupBox2.SuspendLayout();
			groupBox1.SuspendLayout();
			SuspendLayout();
			// 
			// btnCancel
			// 
			btnCancel.FlatAppearance.BorderSize = 0;
			btnCancel.Click += new EventHandler(btnCancel_Click);
			// 
			// btnOk
			// 
			btnOk.FlatAppearance.BorderSize = 0;
			btnOk.Click += new EventHandler(btnOk_Click);
			// 
			// tabControl1
			// 
			tabControl1.Controls.Add(tabPage1);
			tabControl1.Location = new Point(12, 12);
			tabControl1.Name = "tabControl1";
			tabControl1.SelectedIndex = 0;
			tabControl1.Size = new Size(347, 329);
			tabControl1.TabIndex = 2;
			// 
			// tabPage1
			// 
			tabPage1.BackColor = Color.White;
			tabPage1.Controls.Add(groupBox2);
			tabPage1.Controls.Add(groupBox1);
			tabPage1.Location = new Point(4, 23);
			tabPage1.Name = "tabPage1";
			tabPage1.Padding = new Padding(3);
			tabPage1.Size = new Size(339, 302);
			tabPage1.TabIndex = 0;
			tabPage1.Text = "Capture Devices";
			// 
			// groupBox2
			// 
			groupBox2.Controls.Add(label1);
			groupBox2.Controls.Add(chkShowCaptureDevicePrompt);
			groupBox2.Location = new Point(6, 173);
			groupBox2.Name = "groupBox2";
			groupBox2.Size = new Size(327, 80);
			groupBox2.TabIndex = 4;
			groupBox2.TabStop = false;
			groupBox2.Text = "Options";
			// 
			// label1
			// 
			label1.Location = new Point(37, 43);
			label1.Name = "label1";
			label1.Size = new Size(273, 34);
			label1.TabIndex = 1;
			label1.Text = "This will start the card swipe interface to accept your card data automatically when the interface loads.";
			// 
			// chkShowCaptureDevicePrompt
			// 
			chkShowCaptureDevicePrompt.AutoSize = true;
			chkShowCaptureDevicePrompt.Font = new Font("Verdana", 8.25f);
			chkShowCaptureDevicePrompt.Location = new Point(16, 19);
			chkShowCaptureDevicePrompt.Name = "chkShowCaptureDevicePrompt";
			chkShowCaptureDevicePrompt.Size = new Size(205, 17);
			chkShowCaptureDevicePrompt.TabIndex = 0;
			chkShowCaptureDevicePrompt.Text = "Automatically Start Card Swipe";
			chkShowCaptureDevicePrompt.UseVisualStyleBackColor = true;
			// 
			// groupBox1
			// 
			groupBox1.Controls.Add(lnkRefreshDevices);
			groupBox1.Controls.Add(lstSupportedDevices);
			groupBox1.Location = new Point(6, 10);
			groupBox1.Name = "groupBox1";
			groupBox1.Size = new Size(327, 157);
			groupBox1.TabIndex = 3;
			groupBox1.TabStop = false;
			groupBox1.Text = "Available Capture Devices";
			// 
			// lnkRefreshDevices
			// 
			lnkRefreshDevices.AutoSize = true;
			lnkRefreshDevices.Location = new Point(224, 131);
			lnkRefreshDevices.Name = "lnkRefreshDevices";
			lnkRefreshDevices.Size = new Size(86, 13);
			lnkRefreshDevices.TabIndex = 5;
			lnkRefreshDevices.TabStop = true;
			lnkRefreshDevices.Text = "Refresh Devices";
			lnkRefreshDevices.LinkClicked += new LinkLabelLinkClickedEventHandler(lnkRefreshDevices_LinkClicked);
			// 
			// lstSupportedDevices
			// 
			lstSupportedDevices.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			lstSupportedDevices.CheckOnClick = true;
			lstSupportedDevices.FormattingEnabled = true;
			lstSupportedDevices.Location = new Point(16, 19);
			lstSupportedDevices.Name = "lstSupportedDevices";
			lstSupportedDevices.Size = new Size(294, 109);
			lstSupportedDevices.TabIndex = 0;
			lstSupportedDevices.ItemCheck += new ItemCheckEventHandler(lstSupportedDevices_ItemCheck);
			// 
			// ApplicationSettings
			// 
			AutoScaleDimensions = new SizeF(6f, 13f);
			ClientSize = new Size(371, 397);
			Controls.Add(tabControl1);
			Name = "ApplicationSettings";
			Text = "Contoso Exchange - Settings";
			Load += new EventHandler(ApplicationSettings_Load);
			Controls.SetChildIndex(tabControl1, 0);
			Controls.SetChildIndex(btnCancel, 0);
			Controls.SetChildIndex(btnOk, 0);
			tabControl1.ResumeLayout(false);
			tabPage1.ResumeLayout(false);
			groupBox2.ResumeLayout(false);
			groupBox2.PerformLayout();
			groupBox1.ResumeLayout(false);
			groupBox1.PerformLayout();
			ResumeLayout(false);
		}

		#endregion
	}
}
