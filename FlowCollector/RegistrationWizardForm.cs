/*
 * Runs a licence wizard whose start page jumps to one of three pages: user details for
 * registration, a search page listing licence files recorded in the registry, or a file page for
 * choosing a licence. wzInit_BeforeSwitchPages handles Next: it submits the registration, verifies
 * the chosen file before the confirm page, and installs the file when leaving the confirm page.
 * One details table moves between the search and confirm pages and is filled by TryLoadRegistry
 * through ShowRegistryDetails.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Net;
using System.Windows.Forms;
using System.Xml;
using Microsoft.Win32;
using QuataRo.Dialogs.vDialog;
using QuataRo.Shared.Components.Helpers;
using QuataRo.Shared.Components.UAC;
using QuataRo.Shared.Components.UI;
using QuataRo.Shared.Components.WizardBuilder;

/// <summary>
/// Wizard with three paths from the start page: send registration details, list licences recorded
/// on this machine, or verify a chosen licence file and install it.
/// </summary>
internal sealed class RegistrationWizardForm : Form
{
  /// <summary>
  /// Used as the registry value name for lookups and installs, as the dialog caption and in the
  /// registration XML. The parameterless constructor sets it to Application.ProductName.
  /// </summary>
  public string ProductTitle;
  /// <summary>
  /// Encrypted text that TryLoadRegistry decrypts into the public key XML. The parameterless
  /// constructor leaves it null.
  /// </summary>
  public string RegistryRootPath;
  private IContainer components;
  private Wizard wzInit;
  private WizardPage pageStart;
  private WizardPage pageUserInfo;
  private WizardPage pageSearch;
  private WizardPage pageLicenseFile;
  private CommandLink btnRegister;
  private CommandLink btnSearch;
  private CommandLink btnLoadFile;
  internal PictureBox logoPictureBox;
  internal Label titleLabel;
  internal TableLayoutPanel userInfoTable;
  internal Label emailLabel;
  internal TextBox emailTextBox;
  internal Label phoneLabel;
  internal TextBox phoneTextBox;
  internal TextBox companyTextBox;
  internal Label nameLabel;
  internal TextBox nameTextBox;
  internal Label companyLabel;
  internal Label serialLabel;
  internal TextBox serialTextBox;
  internal Label infoHeadingLabel;
  /// <summary>
  /// Shared by the search and confirm pages. Whichever page was last set as its Parent shows it.
  /// </summary>
  internal TableLayoutPanel registryDetailsTable;
  internal Label registeredToLabel;
  internal TextBox productVersionTextBox;
  internal TextBox registryCompanyTextBox;
  internal Label registryNameLabel;
  internal TextBox registryNameTextBox;
  internal Label registryCompanyLabel;
  internal Label registryKeyLabel;
  internal TextBox installDateTextBox;
  internal LinkLabel registryLinkLabel;
  internal Label registryStatusLabel;
  internal Label searchHeadingLabel;
  internal Button browseButton;
  internal TextBox filePathTextBox;
  internal Label fileHintLabel;
  private WizardPage pageConfirm;
  private WizardPage pageFinish;
  private LinkLabel llbReadme;
  /// <summary>
  /// Bound to the licence paths read from the registry. Each selection change runs TryLoadRegistry
  /// on the selected path.
  /// </summary>
  private ListBox lstInstances;
  private Label lblNotFound;
  internal Label failureLabel;

  public RegistrationWizardForm()
  {
    this.InitializeComponent();
    this.ProductTitle = Application.ProductName;
    this.wzInit.ActivatePage(this.pageStart);
  }

  /// <summary>
  /// Chains to the parameterless constructor, so the controls are built and the start page is
  /// active before the two fields are replaced.
  /// </summary>
  public RegistrationWizardForm(string productTitle, string registryRootPath)
    : this()
  {
    this.ProductTitle = productTitle;
    this.RegistryRootPath = registryRootPath;
  }

  private void btnSearch_Click(object sender, EventArgs e)
  {
    this.wzInit.ActivatePage(this.pageSearch);
  }

  private void wzInit_BeforeSwitchPages(
    object sender,
    Wizard.BeforeSwitchPagesEventArgs e)
  {
    // Page order is start, user info, search, licence file, confirm, finish, so index +1 means
    // Next. Cancelling stops the move onto the search page; SubmitRegistration picks the next page
    // itself.
    if (e.OldPage == this.pageUserInfo && e.NewIndex == e.OldIndex + 1)
    {
      this.SubmitRegistration();
      e.Cancel = true;
    }
    else if (e.OldPage == this.pageLicenseFile && e.NewIndex == e.OldIndex + 1)
    {
      Cursor.Current = Cursors.WaitCursor;
      // ValidateAndLoad moves the details table onto the confirm page and fills it before the move
      // happens. When the file is missing or fails verification, a warning shows and the move is
      // cancelled, so the user stays on the file page.
      if (!this.ValidateAndLoad(this.filePathTextBox.Text))
      {
        VDialog.Show(Messages.GetMessage09(), this.ProductTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
        e.Cancel = true;
      }
    }
    else if (e.OldPage == this.pageConfirm)
    {
      // The index is not checked here, so any switch away from the confirm page installs the file.
      // The finish link text then reports success or failure, and the switch is not cancelled.
      Cursor.Current = Cursors.WaitCursor;
      if (this.InstallLicenseFile(this.filePathTextBox.Text))
        LinkTextBuilder.SetLinkText(this.llbReadme, Messages.GetMessage01());
      else
        LinkTextBuilder.SetLinkText(this.llbReadme, Messages.GetMessage02());
    }
  }

  /// <summary>
  /// Builds an XML document from the product details, the typed fields and the machine identifier,
  /// writes it to a temp file and uploads it. On failure the user can cancel or save the XML
  /// through a dialog, and the finish page then opens with the other text.
  /// </summary>
  public void SubmitRegistration()
  {
    // Trimmed, so whitespace-only fields are rejected here even though the TextChanged check
    // enables Next for them.
    if (this.nameTextBox.Text.Trim() != string.Empty && this.emailTextBox.Text.Trim() != string.Empty)
    {
      XmlDocument doc = new XmlDocument();
      doc.AppendChild((XmlNode) doc.CreateElement(StringCache.GetString(888337733)));
      XmlElement documentElement = doc.DocumentElement;
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey03)).InnerText = StringCache.GetString(888337752);
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey04)).InnerText = this.ProductTitle;
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey05)).InnerText = Application.ProductVersion;
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey01)).InnerText = this.nameTextBox.Text;
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey02)).InnerText = this.companyTextBox.Text;
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey06)).InnerText = this.serialTextBox.Text;
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey07)).InnerText = this.phoneTextBox.Text;
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey08)).InnerText = this.emailTextBox.Text;
      documentElement.AppendChild((XmlNode) doc.CreateElement(ConfigNames.SettingKey09)).InnerText = HardwareInfo.GetMachineUuid();
      // Starts empty so the finally block can always try the delete. Any failure there, including
      // when no temp file was written, is swallowed.
      string fileName = string.Empty;
      try
      {
        try
        {
          // A new GUID name in the temp folder keeps separate submissions from writing to the same
          // file.
          fileName = Path.Combine(Path.GetTempPath(),
             Guid.NewGuid().ToString(StringCache.GetString(888337762)) + StringCache.GetString(888337770));
          doc.Save(fileName);
          // Posts the file to the address held in ConfigNames.SettingKey10. A failure while saving
          // or uploading goes to the catch below and skips the success text.
          new WebClient().UploadFile(ConfigNames.SettingKey10, fileName);
          LinkTextBuilder.SetLinkText(this.llbReadme, Messages.GetMessage03());
          this.wzInit.ActivatePage(this.pageFinish);
        }
        catch
        {
          // Cancel leaves the wizard on the user info page, because the page move was already
          // cancelled.
          if (VDialog.Show(Messages.GetMessage05(), Application.ProductName, MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation) == DialogResult.Cancel)
            return;
          try
          {
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.Filter = Messages.GetMessage16();
            saveFileDialog.FileName = StringCache.GetString(888337780);
            if (saveFileDialog.ShowDialog((IWin32Window) this) == DialogResult.OK)
            {
              doc.Save(saveFileDialog.FileName);
              this.DialogResult = DialogResult.Cancel;
              this.Close();
            }
          }
          catch (Exception ex)
          {
            MessageBox.Show(string.Format(Messages.GetMessage07(), (object) ex.Message));
          }
          LinkTextBuilder.SetLinkText(this.llbReadme, Messages.GetMessage04());
          this.wzInit.ActivatePage(this.pageFinish);
        }
      }
      finally
      {
        // The temp file is removed whether or not the upload succeeded.
        try
        {
          File.Delete(fileName);
        }
        catch
        {
        }
      }
    }
    else
    {
      // Reached when the name or email is blank after trimming. Nothing is uploaded, and the
      // wizard stays on the user info page.
      VDialog.Show(Messages.GetMessage10(), Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
    }
  }

  /// <summary>
  /// Handles TextChanged for the name and email boxes. It is also called after the name is
  /// pre-filled.
  /// </summary>
  private void UserInfo_TextChanged(object sender, EventArgs e)
  {
    // Only emptiness is tested, with no trimming or format check.
    this.wzInit.NextEnabled = this.nameTextBox.Text != string.Empty && this.emailTextBox.Text != string.Empty;
  }

  /// <summary>
  /// Lets the page-switch handler re-check Next after it pre-fills the name.
  /// </summary>
  private void UserInfo_TextChanged() => this.UserInfo_TextChanged(null, EventArgs.Empty);

  /// <summary>
  /// Fills the read-only fields of the shared table: name and company come from the licence data
  /// with empty defaults, the expiry date goes into installDateTextBox, and the version is the
  /// data's XML version.
  /// </summary>
  public void ShowRegistryDetails(LicenseValidator license)
  {
    this.registryNameTextBox.Text = license.GetLicenseData().GetValue(ConfigNames.SettingKey01, string.Empty);
    this.registryCompanyTextBox.Text = license.GetLicenseData().GetValue(ConfigNames.SettingKey02, string.Empty);
    DateTime? expiryDate = license.GetExpiryDate();
    // A null expiry date gives an empty string here.
    this.installDateTextBox.Text = expiryDate.ToString();
    this.productVersionTextBox.Text = license.GetLicenseData().xmlVersion.ToString();
    // Any status other than 0 shows the message.
    if (license.GetStatus() == 0)
      this.registryStatusLabel.Text = string.Empty;
    else
      this.registryStatusLabel.Text = Messages.GetMessage12();
  }

  /// <summary>
  /// Returns false on any exception without updating the not-found label or the details table.
  /// </summary>
  public bool TryLoadRegistry(string licenseFile)
  {
    // A fresh validator on each call, so a key or licence loaded for one path never carries into
    // the next lookup.
    LicenseValidator license = new LicenseValidator();
    Cursor.Current = Cursors.WaitCursor;
    try
    {
      // The public key XML is decrypted from RegistryRootPath, so this must be set before any
      // lookup.
      license.LoadPublicKeyXml(LicenseValidator.DecryptString(this.RegistryRootPath));
      bool flag;
      // An empty path means looking up the product title's entry under HKLM instead of a file.
      if (!string.IsNullOrEmpty(licenseFile))
        flag = license.VerifyLicenseFile(licenseFile);
      else
        flag = license.LoadLicenseFromRegistry(this.ProductTitle, Registry.LocalMachine);
      // Failure shows the not-found label and hides the table. Success hides the label, shows the
      // table and fills it.
      if (!flag)
      {
        this.lblNotFound.Show();
        this.registryDetailsTable.Hide();
        return false;
      }
      this.lblNotFound.Hide();
      this.registryDetailsTable.Show();
      this.ShowRegistryDetails(license);
      return true;
    }
    catch
    {
      return false;
    }
  }

  public bool ValidateAndLoad(string licenseFile)
  {
    // Checks the text box path, not the parameter. The shown caller passes that same text.
    if (File.Exists(this.filePathTextBox.Text))
    {
      // One details table is shared. It moves here for confirmation, and the search page takes it
      // back when opened.
      this.registryDetailsTable.Parent = (Control) this.pageConfirm;
      // The shield marks that the next step records the licence with elevated rights.
      VistaTools.AddShieldToButton(this.wzInit.buttonNext);
      return this.TryLoadRegistry(licenseFile);
    }
    return false;
  }

  private bool InstallLicenseFile(string licenseFile)
  {
    // The target folder comes from a cached format string filled with the common application data
    // path and the product name, and the file keeps its chosen name. For a chosen file a.lic, the
    // target is that folder plus a.lic.
    string targetFile = Path.Combine(string.Format(StringCache.GetString(888337670), (object) Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), (object) Application.ProductName), Path.GetFileName(licenseFile));
    // Skips the copy when the chosen file is already the target, so a file is never read and
    // rewritten in place.
    if (targetFile != licenseFile)
    {
      try
      {
        // Copies the bytes unchanged. A missing target folder or an unreadable source throws,
        // shows the error dialog and returns false before anything is recorded.
        File.WriteAllBytes(targetFile, File.ReadAllBytes(this.filePathTextBox.Text));
      }
      catch (Exception ex)
      {
        VDialog.Show(string.Format(Messages.GetMessage06(), (object) ex.Message), this.ProductTitle, MessageBoxButtons.OK, MessageBoxIcon.Hand);
        return false;
      }
    }
    // Records the target path even when no copy was needed.
    if (LicenseValidator.SetValueElevated(this.ProductTitle, Registry.LocalMachine, targetFile))
      return true;
    VDialog.Show(Messages.GetMessage08(), this.ProductTitle, MessageBoxButtons.OK, MessageBoxIcon.Hand);
    return false;
  }

  /// <summary>
  /// Setting the path box fires its TextChanged handler, which enables Next only when the file
  /// exists. Cancelling the dialog keeps the old path.
  /// </summary>
  private void browseButton_Click(object sender, EventArgs e)
  {
    OpenFileDialog openFileDialog = new OpenFileDialog();
    openFileDialog.Filter = Messages.GetMessage13();
    if (openFileDialog.ShowDialog(this) != DialogResult.OK)
      return;
    this.filePathTextBox.Text = openFileDialog.FileName;
  }

  protected override void Dispose(bool disposing)
  {
    if (disposing && this.components != null)
      this.components.Dispose();
    base.Dispose(disposing);
  }

  /// <summary>
  /// Builds every page and control and wires their handlers; the index checks in
  /// wzInit_BeforeSwitchPages rely on the Pages order set here. After a switch to the search page,
  /// the table moves there and the registry's licence paths are bound to the list, with the first
  /// one selected. After a switch to the user info page, the name is pre-filled with the Windows
  /// user name. The load-file button pre-fills the first recorded licence path, and the path box
  /// enables Next only while that file exists.
  /// </summary>
  private void InitializeComponent()
  {
    ComponentResourceManager resources = new ComponentResourceManager(typeof (RegistrationWizardForm));
    this.wzInit = new Wizard();
    this.pageStart = new WizardPage();
    this.btnSearch = new CommandLink();
    this.btnLoadFile = new CommandLink();
    this.btnRegister = new CommandLink();
    this.pageLicenseFile = new WizardPage();
    this.browseButton = new Button();
    this.filePathTextBox = new TextBox();
    this.fileHintLabel = new Label();
    this.pageConfirm = new WizardPage();
    this.failureLabel = new Label();
    this.pageFinish = new WizardPage();
    this.llbReadme = new LinkLabel();
    this.pageSearch = new WizardPage();
    this.lblNotFound = new Label();
    this.lstInstances = new ListBox();
    this.registryDetailsTable = new TableLayoutPanel();
    this.registeredToLabel = new Label();
    this.productVersionTextBox = new TextBox();
    this.registryCompanyTextBox = new TextBox();
    this.registryNameLabel = new Label();
    this.registryNameTextBox = new TextBox();
    this.registryCompanyLabel = new Label();
    this.installDateTextBox = new TextBox();
    this.registryLinkLabel = new LinkLabel();
    this.registryStatusLabel = new Label();
    this.registryKeyLabel = new Label();
    this.searchHeadingLabel = new Label();
    this.pageUserInfo = new WizardPage();
    this.logoPictureBox = new PictureBox();
    this.titleLabel = new Label();
    this.userInfoTable = new TableLayoutPanel();
    this.emailLabel = new Label();
    this.emailTextBox = new TextBox();
    this.phoneLabel = new Label();
    this.phoneTextBox = new TextBox();
    this.companyTextBox = new TextBox();
    this.nameLabel = new Label();
    this.nameTextBox = new TextBox();
    this.companyLabel = new Label();
    this.serialLabel = new Label();
    this.serialTextBox = new TextBox();
    this.infoHeadingLabel = new Label();
    this.wzInit.SuspendLayout();
    this.pageStart.SuspendLayout();
    this.pageLicenseFile.SuspendLayout();
    this.pageConfirm.SuspendLayout();
    this.pageFinish.SuspendLayout();
    this.pageSearch.SuspendLayout();
    this.registryDetailsTable.SuspendLayout();
    this.pageUserInfo.SuspendLayout();
    ((ISupportInitialize) this.logoPictureBox).BeginInit();
    this.userInfoTable.SuspendLayout();
    this.SuspendLayout();
    this.wzInit.Controls.Add((Control) this.pageStart);
    this.wzInit.Controls.Add((Control) this.pageLicenseFile);
    this.wzInit.Controls.Add((Control) this.pageConfirm);
    this.wzInit.Controls.Add((Control) this.pageFinish);
    this.wzInit.Controls.Add((Control) this.pageSearch);
    this.wzInit.Controls.Add((Control) this.pageUserInfo);
    resources.ApplyResources(this.wzInit, StringCache.GetString(888337691));
    this.wzInit.Name = StringCache.GetString(888337691);
    this.wzInit.Pages.AddRange(new WizardPage[6]
    {
       this.pageStart,
       this.pageUserInfo,
       this.pageSearch,
       this.pageLicenseFile,
       this.pageConfirm,
       this.pageFinish
    });
    this.wzInit.BeforeSwitchPages += new Wizard.BeforeSwitchPagesEventHandler(this.wzInit_BeforeSwitchPages);
    this.wzInit.AfterSwitchPages += new Wizard.AfterSwitchPagesEventHandler((sender, e) =>
    {
      Cursor.Current = Cursors.WaitCursor;
      if (e.NewPage == this.pageSearch)
      {
        LicenseValidator license = new LicenseValidator();
        try
        {
          this.registryDetailsTable.Parent = (Control) this.pageSearch;
          List<string> licenseFiles = license.ReadRegistryValues(this.ProductTitle, null);
          this.lstInstances.DataSource = licenseFiles;
          if (licenseFiles.Count > 0)
            this.lstInstances.SelectedIndex = 0;
        }
        catch
        {
        }
      }
      else if (e.NewPage == this.pageUserInfo)
      {
        this.nameTextBox.Text = Environment.UserName;
        this.nameTextBox.SelectAll();
        this.nameTextBox.Focus();
        this.UserInfo_TextChanged();
      }
    });
    this.pageStart.BackVisible = enumOverrideBoolean.False;
    this.pageStart.CancelVisible = enumOverrideBoolean.Default;
    this.pageStart.Controls.Add((Control) this.btnSearch);
    this.pageStart.Controls.Add((Control) this.btnLoadFile);
    this.pageStart.Controls.Add((Control) this.btnRegister);
    resources.ApplyResources(this.pageStart, StringCache.GetString(888337711));
    this.pageStart.Name = StringCache.GetString(888337711);
    this.pageStart.NextPage = (WizardPage) null;
    this.pageStart.NextVisible = enumOverrideBoolean.False;
    this.pageStart.PreviousPage = (WizardPage) null;
    this.pageStart.Style = WizardPageStyle.Standard;
    resources.ApplyResources(this.btnSearch, StringCache.GetString(888338118));
    this.btnSearch.Image = null;
    this.btnSearch.ImageVerticalAlign = CommandLink.VerticalAlign.Middle;
    this.btnSearch.Name = StringCache.GetString(888338118);
    this.btnSearch.TextVerticalAlign = CommandLink.VerticalAlign.Middle;
    this.btnSearch.UseVisualStyleBackColor = true;
    this.btnSearch.Click += new EventHandler(this.btnSearch_Click);
    resources.ApplyResources(this.btnLoadFile, StringCache.GetString(888338141));
    this.btnLoadFile.Image = null;
    this.btnLoadFile.ImageVerticalAlign = CommandLink.VerticalAlign.Middle;
    this.btnLoadFile.Name = StringCache.GetString(888338141);
    this.btnLoadFile.TextVerticalAlign = CommandLink.VerticalAlign.Middle;
    this.btnLoadFile.UseVisualStyleBackColor = true;
    this.btnLoadFile.Click += new EventHandler((sender, e) =>
    {
      List<string> licenseFiles = new LicenseValidator().ReadRegistryValues(this.ProductTitle, Registry.LocalMachine);
      if (licenseFiles.Count > 0)
        this.filePathTextBox.Text = licenseFiles[0];
      this.wzInit.ActivatePage(this.pageLicenseFile);
    });
    resources.ApplyResources(this.btnRegister, StringCache.GetString(888338159));
    this.btnRegister.Image = null;
    this.btnRegister.ImageVerticalAlign = CommandLink.VerticalAlign.Middle;
    this.btnRegister.Name = StringCache.GetString(888338159);
    this.btnRegister.TextVerticalAlign = CommandLink.VerticalAlign.Middle;
    this.btnRegister.UseVisualStyleBackColor = true;
    this.btnRegister.Click += new EventHandler((sender, e) =>
      this.wzInit.ActivatePage(this.pageUserInfo));
    this.pageLicenseFile.BackVisible = enumOverrideBoolean.True;
    this.pageLicenseFile.CancelVisible = enumOverrideBoolean.Default;
    this.pageLicenseFile.Controls.Add((Control) this.browseButton);
    this.pageLicenseFile.Controls.Add((Control) this.filePathTextBox);
    this.pageLicenseFile.Controls.Add((Control) this.fileHintLabel);
    resources.ApplyResources(this.pageLicenseFile, StringCache.GetString(888338049));
    this.pageLicenseFile.Name = StringCache.GetString(888338049);
    this.pageLicenseFile.NextPage = (WizardPage) null;
    this.pageLicenseFile.NextVisible = enumOverrideBoolean.True;
    this.pageLicenseFile.PreviousPage = this.pageStart;
    this.pageLicenseFile.Style = WizardPageStyle.Standard;
    resources.ApplyResources(this.browseButton, StringCache.GetString(888338070));
    this.browseButton.Name = StringCache.GetString(888338070);
    this.browseButton.UseVisualStyleBackColor = true;
    this.browseButton.Click += new EventHandler(this.browseButton_Click);
    resources.ApplyResources(this.filePathTextBox, StringCache.GetString(888338090));
    this.filePathTextBox.Name = StringCache.GetString(888338090);
    this.filePathTextBox.TextChanged += (EventHandler) ((sender, e) =>
      this.wzInit.NextEnabled = File.Exists(this.filePathTextBox.Text));
    this.fileHintLabel.ForeColor = Color.DarkBlue;
    resources.ApplyResources(this.fileHintLabel, StringCache.GetString(888337989));
    this.fileHintLabel.Name = StringCache.GetString(888337989);
    this.pageConfirm.BackVisible = enumOverrideBoolean.True;
    this.pageConfirm.CancelVisible = enumOverrideBoolean.Default;
    this.pageConfirm.Controls.Add((Control) this.failureLabel);
    resources.ApplyResources(this.pageConfirm, StringCache.GetString(888338003));
    this.pageConfirm.Name = StringCache.GetString(888338003);
    this.pageConfirm.NextPage = (WizardPage) null;
    this.pageConfirm.NextVisible = enumOverrideBoolean.Default;
    this.pageConfirm.PreviousPage = (WizardPage) null;
    this.pageConfirm.Style = WizardPageStyle.Standard;
    this.failureLabel.ForeColor = Color.DarkBlue;
    resources.ApplyResources(this.failureLabel, StringCache.GetString(888338028));
    this.failureLabel.Name = StringCache.GetString(888338028);
    this.pageFinish.BackVisible = enumOverrideBoolean.False;
    this.pageFinish.CancelVisible = enumOverrideBoolean.True;
    this.pageFinish.Controls.Add((Control) this.llbReadme);
    resources.ApplyResources(this.pageFinish, StringCache.GetString(888338042));
    this.pageFinish.Name = StringCache.GetString(888338042);
    this.pageFinish.NextPage = (WizardPage) null;
    this.pageFinish.NextVisible = enumOverrideBoolean.False;
    this.pageFinish.PreviousPage = (WizardPage) null;
    this.pageFinish.Style = WizardPageStyle.Custom;
    resources.ApplyResources(this.llbReadme, StringCache.GetString(888337931));
    this.llbReadme.BackColor = Color.Transparent;
    this.llbReadme.Name = StringCache.GetString(888337931);
    this.pageSearch.BackVisible = enumOverrideBoolean.True;
    this.pageSearch.CancelVisible = enumOverrideBoolean.Default;
    this.pageSearch.Controls.Add((Control) this.lblNotFound);
    this.pageSearch.Controls.Add((Control) this.lstInstances);
    this.pageSearch.Controls.Add((Control) this.registryDetailsTable);
    this.pageSearch.Controls.Add((Control) this.searchHeadingLabel);
    resources.ApplyResources(this.pageSearch, StringCache.GetString(888337951));
    this.pageSearch.Name = StringCache.GetString(888337951);
    this.pageSearch.NextPage = (WizardPage) null;
    this.pageSearch.NextVisible = enumOverrideBoolean.False;
    this.pageSearch.PreviousPage = this.pageStart;
    this.pageSearch.Style = WizardPageStyle.Standard;
    resources.ApplyResources(this.lblNotFound, StringCache.GetString(888337972));
    this.lblNotFound.ForeColor = Color.DarkRed;
    this.lblNotFound.Name = StringCache.GetString(888337972);
    this.lstInstances.FormattingEnabled = true;
    resources.ApplyResources(this.lstInstances, StringCache.GetString(888338382));
    this.lstInstances.Name = StringCache.GetString(888338382);
    this.lstInstances.SelectedIndexChanged += (EventHandler) ((sender, e) => this.TryLoadRegistry(this.lstInstances.SelectedValue.ToString()));
    resources.ApplyResources(this.registryDetailsTable, StringCache.GetString(888338402));
    this.registryDetailsTable.Controls.Add((Control) this.registeredToLabel, 0, 3);
    this.registryDetailsTable.Controls.Add((Control) this.productVersionTextBox, 1, 3);
    this.registryDetailsTable.Controls.Add((Control) this.registryCompanyTextBox, 1, 1);
    this.registryDetailsTable.Controls.Add((Control) this.registryNameLabel, 0, 0);
    this.registryDetailsTable.Controls.Add((Control) this.registryNameTextBox, 1, 0);
    this.registryDetailsTable.Controls.Add((Control) this.registryCompanyLabel, 0, 1);
    this.registryDetailsTable.Controls.Add((Control) this.installDateTextBox, 1, 2);
    this.registryDetailsTable.Controls.Add((Control) this.registryLinkLabel, 1, 5);
    this.registryDetailsTable.Controls.Add((Control) this.registryStatusLabel, 1, 4);
    this.registryDetailsTable.Controls.Add((Control) this.registryKeyLabel, 0, 2);
    this.registryDetailsTable.Name = StringCache.GetString(888338402);
    resources.ApplyResources(this.registeredToLabel, StringCache.GetString(888338419));
    this.registeredToLabel.Name = StringCache.GetString(888338419);
    resources.ApplyResources(this.productVersionTextBox, StringCache.GetString(888338304));
    this.productVersionTextBox.BackColor = SystemColors.Window;
    this.productVersionTextBox.Name = StringCache.GetString(888338304);
    this.productVersionTextBox.ReadOnly = true;
    resources.ApplyResources(this.registryCompanyTextBox, StringCache.GetString(888338328));
    this.registryCompanyTextBox.BackColor = SystemColors.Window;
    this.registryCompanyTextBox.Name = StringCache.GetString(888338328);
    this.registryCompanyTextBox.ReadOnly = true;
    resources.ApplyResources(this.registryNameLabel, StringCache.GetString(888338347));
    this.registryNameLabel.Name = StringCache.GetString(888338347);
    resources.ApplyResources(this.registryNameTextBox, StringCache.GetString(888338360));
    this.registryNameTextBox.BackColor = SystemColors.Window;
    this.registryNameTextBox.Name = StringCache.GetString(888338360);
    this.registryNameTextBox.ReadOnly = true;
    resources.ApplyResources(this.registryCompanyLabel, StringCache.GetString(888338250));
    this.registryCompanyLabel.Name = StringCache.GetString(888338250);
    resources.ApplyResources(this.installDateTextBox, StringCache.GetString(888338263));
    this.installDateTextBox.BackColor = SystemColors.Window;
    this.installDateTextBox.Name = StringCache.GetString(888338263);
    this.installDateTextBox.ReadOnly = true;
    resources.ApplyResources(this.registryLinkLabel, StringCache.GetString(888338283));
    this.registryLinkLabel.Name = StringCache.GetString(888338283);
    this.registryLinkLabel.TabStop = true;
    resources.ApplyResources(this.registryStatusLabel, StringCache.GetString(888338303));
    this.registryStatusLabel.Name = StringCache.GetString(888338303);
    resources.ApplyResources(this.registryKeyLabel, StringCache.GetString(888338193));
    this.registryKeyLabel.Name = StringCache.GetString(888338193);
    this.searchHeadingLabel.ForeColor = Color.DarkBlue;
    resources.ApplyResources(this.searchHeadingLabel, StringCache.GetString(888338206));
    this.searchHeadingLabel.Name = StringCache.GetString(888338206);
    this.pageUserInfo.BackVisible = enumOverrideBoolean.True;
    this.pageUserInfo.CancelVisible = enumOverrideBoolean.Default;
    this.pageUserInfo.Controls.Add((Control) this.logoPictureBox);
    this.pageUserInfo.Controls.Add((Control) this.titleLabel);
    this.pageUserInfo.Controls.Add((Control) this.userInfoTable);
    this.pageUserInfo.Controls.Add((Control) this.infoHeadingLabel);
    resources.ApplyResources(this.pageUserInfo, StringCache.GetString(888338220));
    this.pageUserInfo.Name = StringCache.GetString(888338220);
    this.pageUserInfo.NextPage = (WizardPage) null;
    this.pageUserInfo.NextVisible = enumOverrideBoolean.True;
    this.pageUserInfo.PreviousPage = this.pageStart;
    this.pageUserInfo.Style = WizardPageStyle.Standard;
    resources.ApplyResources(this.logoPictureBox, StringCache.GetString(888336579));
    this.logoPictureBox.Name = StringCache.GetString(888336579);
    this.logoPictureBox.TabStop = false;
    resources.ApplyResources(this.titleLabel, StringCache.GetString(888336603));
    this.titleLabel.Name = StringCache.GetString(888336603);
    resources.ApplyResources(this.userInfoTable, StringCache.GetString(888336628));
    this.userInfoTable.Controls.Add((Control) this.emailLabel, 0, 4);
    this.userInfoTable.Controls.Add((Control) this.emailTextBox, 1, 4);
    this.userInfoTable.Controls.Add((Control) this.phoneLabel, 0, 3);
    this.userInfoTable.Controls.Add((Control) this.phoneTextBox, 1, 3);
    this.userInfoTable.Controls.Add((Control) this.companyTextBox, 1, 1);
    this.userInfoTable.Controls.Add((Control) this.nameLabel, 0, 0);
    this.userInfoTable.Controls.Add((Control) this.nameTextBox, 1, 0);
    this.userInfoTable.Controls.Add((Control) this.companyLabel, 0, 1);
    this.userInfoTable.Controls.Add((Control) this.serialLabel, 0, 2);
    this.userInfoTable.Controls.Add((Control) this.serialTextBox, 1, 2);
    this.userInfoTable.Name = StringCache.GetString(888336628);
    resources.ApplyResources(this.emailLabel, StringCache.GetString(888336526));
    this.emailLabel.Name = StringCache.GetString(888336526);
    resources.ApplyResources(this.emailTextBox, StringCache.GetString(888336541));
    this.emailTextBox.Name = StringCache.GetString(888336541);
    this.emailTextBox.TextChanged += new EventHandler(this.UserInfo_TextChanged);
    resources.ApplyResources(this.phoneLabel, StringCache.GetString(888336556));
    this.phoneLabel.Name = StringCache.GetString(888336556);
    resources.ApplyResources(this.phoneTextBox, StringCache.GetString(888336573));
    this.phoneTextBox.Name = StringCache.GetString(888336573);
    resources.ApplyResources(this.companyTextBox, StringCache.GetString(888336462));
    this.companyTextBox.Name = StringCache.GetString(888336462);
    resources.ApplyResources(this.nameLabel, StringCache.GetString(888336478));
    this.nameLabel.Name = StringCache.GetString(888336478);
    resources.ApplyResources(this.nameTextBox, StringCache.GetString(888336493));
    this.nameTextBox.Name = StringCache.GetString(888336493);
    this.nameTextBox.TextChanged += new EventHandler(this.UserInfo_TextChanged);
    resources.ApplyResources(this.companyLabel, StringCache.GetString(888336508));
    this.companyLabel.Name = StringCache.GetString(888336508);
    resources.ApplyResources(this.serialLabel, StringCache.GetString(888336396));
    this.serialLabel.Name = StringCache.GetString(888336396);
    resources.ApplyResources(this.serialTextBox, StringCache.GetString(888336413));
    this.serialTextBox.Name = StringCache.GetString(888336413);
    resources.ApplyResources(this.infoHeadingLabel, StringCache.GetString(888336430));
    this.infoHeadingLabel.ForeColor = Color.DarkBlue;
    this.infoHeadingLabel.Name = StringCache.GetString(888336430);
    resources.ApplyResources(this, StringCache.GetString(888336443));
    this.AutoScaleMode = AutoScaleMode.Font;
    this.Controls.Add((Control) this.wzInit);
    this.FormBorderStyle = FormBorderStyle.FixedDialog;
    this.MaximizeBox = false;
    this.MinimizeBox = false;
    this.Name = StringCache.GetString(888336839);
    this.wzInit.ResumeLayout(false);
    this.pageStart.ResumeLayout(false);
    this.pageLicenseFile.ResumeLayout(false);
    this.pageLicenseFile.PerformLayout();
    this.pageConfirm.ResumeLayout(false);
    this.pageFinish.ResumeLayout(false);
    this.pageSearch.ResumeLayout(false);
    this.pageSearch.PerformLayout();
    this.registryDetailsTable.ResumeLayout(false);
    this.registryDetailsTable.PerformLayout();
    this.pageUserInfo.ResumeLayout(false);
    this.pageUserInfo.PerformLayout();
    ((ISupportInitialize) this.logoPictureBox).EndInit();
    this.userInfoTable.ResumeLayout(false);
    this.userInfoTable.PerformLayout();
    this.ResumeLayout(false);
  }
}
