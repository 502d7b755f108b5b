' Layout of the main window: Form1's designer files declare the controls; this file creates them,
' names them and places them in a plain arrangement (menus, folder tree, the input/process/output tabs
' with their navigation pictures and panels). Texts come from the code at start-up.
Partial Class Form1

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.SplitContainerMain = New System.Windows.Forms.SplitContainer()
        Me.tvwFolder = New System.Windows.Forms.TreeView()
        Me.fbdRoot = New System.Windows.Forms.FolderBrowserDialog()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.txbRootfolder = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btnRootFolder = New System.Windows.Forms.Button()
        Me.chbWatchSubfolder = New System.Windows.Forms.CheckBox()
        Me.lblSubfolderTreeviewDescription = New System.Windows.Forms.Label()
        Me.pnlConfiguations = New System.Windows.Forms.Panel()
        Me.tabFolderconfig = New System.Windows.Forms.TabControl()
        Me.tbpEingabe = New System.Windows.Forms.TabPage()
        Me.tbpProzess = New System.Windows.Forms.TabPage()
        Me.tbpAusgabe = New System.Windows.Forms.TabPage()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnSpeichernSubFolder = New System.Windows.Forms.Button()
        Me.txbLastFoundConfigFile = New System.Windows.Forms.TextBox()
        Me.imgDeleteConfig = New System.Windows.Forms.Button()
        Me.imgConfig = New System.Windows.Forms.Button()
        Me.imgNoConfig = New System.Windows.Forms.Button()
        Me.lblNoConfig = New System.Windows.Forms.Label()
        Me.lblConfig = New System.Windows.Forms.Label()
        Me.lblProzess = New System.Windows.Forms.Label()
        Me.PictureBox4 = New System.Windows.Forms.PictureBox()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pnlPDFSettings = New System.Windows.Forms.Panel()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.pnlOCR = New System.Windows.Forms.Panel()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.pnlBarcode = New System.Windows.Forms.Panel()
        Me.chbDeleteBarcodepage = New System.Windows.Forms.CheckBox()
        Me.lblBarcodesplit2 = New System.Windows.Forms.Label()
        Me.ddlBarcodetypTrennen = New System.Windows.Forms.ComboBox()
        Me.lblBarcodesplit1 = New System.Windows.Forms.Label()
        Me.txbBarcodeSplitValue = New System.Windows.Forms.TextBox()
        Me.chbBarcodeSplit = New System.Windows.Forms.CheckBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.pnlStamps = New System.Windows.Forms.Panel()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.PictureBox5 = New System.Windows.Forms.PictureBox()
        Me.PictureBox6 = New System.Windows.Forms.PictureBox()
        Me.VersionsinfoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Label44 = New System.Windows.Forms.Label()
        Me.Label43 = New System.Windows.Forms.Label()
        Me.PictureBox8 = New System.Windows.Forms.PictureBox()
        Me.pnlOtherSettings = New System.Windows.Forms.Panel()
        Me.lblFixedPageSplittingValue = New System.Windows.Forms.Label()
        Me.txbFixedPageSplittingValue = New System.Windows.Forms.TextBox()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.chbFixedPageSplitting = New System.Windows.Forms.CheckBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.lblFixedPageSplitActive = New System.Windows.Forms.Label()
        Me.lblBarcodeSplitActive = New System.Windows.Forms.Label()
        Me.Label41 = New System.Windows.Forms.Label()
        Me.Label40 = New System.Windows.Forms.Label()
        Me.txbBlankPageConfidence = New System.Windows.Forms.TextBox()
        Me.chbDeleteBlankPages = New System.Windows.Forms.CheckBox()
        Me.pnlAusgabeFilesystem = New System.Windows.Forms.Panel()
        Me.Label45 = New System.Windows.Forms.Label()
        Me.ddlOutputFormat = New System.Windows.Forms.ComboBox()
        Me.ddlFileNameVariables = New System.Windows.Forms.ComboBox()
        Me.txbFinalFileName = New System.Windows.Forms.TextBox()
        Me.txbFinalStorePath = New System.Windows.Forms.TextBox()
        Me.ddlStorePathVariables = New System.Windows.Forms.ComboBox()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.pnlScan2Home = New System.Windows.Forms.Panel()
        Me.PictureBox9 = New System.Windows.Forms.PictureBox()
        Me.Label51 = New System.Windows.Forms.Label()
        Me.lblLDAPExample = New System.Windows.Forms.Label()
        Me.lblLDAPRoot = New System.Windows.Forms.Label()
        Me.txbLDAProot = New System.Windows.Forms.TextBox()
        Me.chbLDAPActiv = New System.Windows.Forms.CheckBox()
        Me.Label52 = New System.Windows.Forms.Label()
        Me.lblLDAPSearchvalueExample = New System.Windows.Forms.Label()
        Me.lblLDAPSearchvalue = New System.Windows.Forms.Label()
        Me.txbLDAPSearchvalue = New System.Windows.Forms.TextBox()
        Me.chbErweiterteLDAPEinstellungen = New System.Windows.Forms.CheckBox()
        Me.lblAddBarcode6 = New System.Windows.Forms.Label()
        Me.txbAddBarcodeTopLeft = New System.Windows.Forms.TextBox()
        Me.txbAddBarcodeTop = New System.Windows.Forms.TextBox()
        Me.ddlAddBarcodeVariables = New System.Windows.Forms.ComboBox()
        Me.txbAddBarcodeValue = New System.Windows.Forms.TextBox()
        Me.txbAddBarcodeFaktor = New System.Windows.Forms.TextBox()
        Me.lblAddBarcode1 = New System.Windows.Forms.Label()
        Me.ddlAddBarcodeBarcodeType = New System.Windows.Forms.ComboBox()
        Me.chbAddBarcode = New System.Windows.Forms.CheckBox()
        Me.lblBarcodeDateiname = New System.Windows.Forms.Label()
        Me.ddlBC1Typ = New System.Windows.Forms.ComboBox()
        Me.chbBC1 = New System.Windows.Forms.CheckBox()
        Me.lblDemotage = New System.Windows.Forms.Label()
        Me.balken5 = New System.Windows.Forms.PictureBox()
        Me.balken4 = New System.Windows.Forms.PictureBox()
        Me.balken3 = New System.Windows.Forms.PictureBox()
        Me.balken8 = New System.Windows.Forms.PictureBox()
        Me.balken2 = New System.Windows.Forms.PictureBox()
        Me.balken1 = New System.Windows.Forms.PictureBox()
        Me.balken6 = New System.Windows.Forms.PictureBox()
        Me.balken9 = New System.Windows.Forms.PictureBox()
        Me.lblBarcodesplit3 = New System.Windows.Forms.Label()
        Me.ddlBarcodereadSensitivity = New System.Windows.Forms.ComboBox()
        Me.balken10 = New System.Windows.Forms.PictureBox()
        Me.PictureBox10 = New System.Windows.Forms.PictureBox()
        Me.pnlSAP = New System.Windows.Forms.Panel()
        Me.chbSAPExport = New System.Windows.Forms.CheckBox()
        Me.pnlMetadaten = New System.Windows.Forms.Panel()
        Me.chbMetafileStorePathLikeFile = New System.Windows.Forms.CheckBox()
        Me.txbMetafileStorePath = New System.Windows.Forms.TextBox()
        Me.llbExampleTXT = New System.Windows.Forms.LinkLabel()
        Me.llbExampleXML = New System.Windows.Forms.LinkLabel()
        Me.txbMetafileNameExtension = New System.Windows.Forms.TextBox()
        Me.llbMetadatei1 = New System.Windows.Forms.Label()
        Me.ddlMetaFileTextVariables = New System.Windows.Forms.ComboBox()
        Me.txbMetafileText = New System.Windows.Forms.TextBox()
        Me.chbCreateMetafile = New System.Windows.Forms.CheckBox()
        Me.balken11 = New System.Windows.Forms.PictureBox()
        Me.PictureBox11 = New System.Windows.Forms.PictureBox()
        Me.txbScanlogPfad = New System.Windows.Forms.TextBox()
        Me.llbScanlog1 = New System.Windows.Forms.Label()
        Me.ddlScanlogVariables = New System.Windows.Forms.ComboBox()
        Me.chbScanlog = New System.Windows.Forms.CheckBox()
        Me.txbScanlogVariables = New System.Windows.Forms.TextBox()
        Me.btnBackupSelectPath = New System.Windows.Forms.Button()
        Me.txbBackup = New System.Windows.Forms.TextBox()
        Me.lblBackup1 = New System.Windows.Forms.Label()
        Me.chbBackup = New System.Windows.Forms.CheckBox()
        Me.fbdBackup = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblBackup2 = New System.Windows.Forms.Label()
        Me.btnScanlog = New System.Windows.Forms.Button()
        Me.txbScanlogFilename = New System.Windows.Forms.TextBox()
        Me.llbScanlog2 = New System.Windows.Forms.Label()
        Me.fbdScanlog = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblScanlog3 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblMainCounterDigitsExample = New System.Windows.Forms.Label()
        Me.lblFolderCounterDigitsExample = New System.Windows.Forms.Label()
        Me.Label54 = New System.Windows.Forms.Label()
        Me.Label53 = New System.Windows.Forms.Label()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.Label49 = New System.Windows.Forms.Label()
        Me.txbTotalpageCounterDigits = New System.Windows.Forms.TextBox()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.txbMainCounterDigits = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.txbFolderCounterDigits = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.btnSetFolderCounterValue = New System.Windows.Forms.Button()
        Me.HilfeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.IchHabeEineFrageRufenSieMichZurückToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemotesupporttoolStartenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ddlMetaFileStoreVariables = New System.Windows.Forms.ComboBox()
        Me.txbBC7Value = New System.Windows.Forms.TextBox()
        Me.ddlBC7Typ = New System.Windows.Forms.ComboBox()
        Me.chbBC7 = New System.Windows.Forms.CheckBox()
        Me.txbBC6Value = New System.Windows.Forms.TextBox()
        Me.ddlBC6Typ = New System.Windows.Forms.ComboBox()
        Me.chbBC6 = New System.Windows.Forms.CheckBox()
        Me.txbBC5Value = New System.Windows.Forms.TextBox()
        Me.ddlBC5Typ = New System.Windows.Forms.ComboBox()
        Me.chbBC5 = New System.Windows.Forms.CheckBox()
        Me.txbBC4Value = New System.Windows.Forms.TextBox()
        Me.ddlBC4Typ = New System.Windows.Forms.ComboBox()
        Me.chbBC4 = New System.Windows.Forms.CheckBox()
        Me.txbBC3Value = New System.Windows.Forms.TextBox()
        Me.ddlBC3Typ = New System.Windows.Forms.ComboBox()
        Me.chbBC3 = New System.Windows.Forms.CheckBox()
        Me.txbBC2Value = New System.Windows.Forms.TextBox()
        Me.ddlBC2Typ = New System.Windows.Forms.ComboBox()
        Me.chbBC2 = New System.Windows.Forms.CheckBox()
        Me.Label67 = New System.Windows.Forms.Label()
        Me.txbBC1Value = New System.Windows.Forms.TextBox()
        Me.Label66 = New System.Windows.Forms.Label()
        Me.Label80 = New System.Windows.Forms.Label()
        Me.Label79 = New System.Windows.Forms.Label()
        Me.Label78 = New System.Windows.Forms.Label()
        Me.Label77 = New System.Windows.Forms.Label()
        Me.Label76 = New System.Windows.Forms.Label()
        Me.Label75 = New System.Windows.Forms.Label()
        Me.Label74 = New System.Windows.Forms.Label()
        Me.Label73 = New System.Windows.Forms.Label()
        Me.Label72 = New System.Windows.Forms.Label()
        Me.Label71 = New System.Windows.Forms.Label()
        Me.Label70 = New System.Windows.Forms.Label()
        Me.Label69 = New System.Windows.Forms.Label()
        Me.Label68 = New System.Windows.Forms.Label()
        Me.Label85 = New System.Windows.Forms.Label()
        Me.pnlEmail = New System.Windows.Forms.Panel()
        Me.Label81 = New System.Windows.Forms.Label()
        Me.txbEmailCC = New System.Windows.Forms.TextBox()
        Me.Label82 = New System.Windows.Forms.Label()
        Me.txbEmailAn = New System.Windows.Forms.TextBox()
        Me.Label83 = New System.Windows.Forms.Label()
        Me.ddlVariablesEmailBetreff = New System.Windows.Forms.ComboBox()
        Me.chbEmail = New System.Windows.Forms.CheckBox()
        Me.txbEmailVon = New System.Windows.Forms.TextBox()
        Me.chbEmailAttachment = New System.Windows.Forms.CheckBox()
        Me.llbEmailExample = New System.Windows.Forms.LinkLabel()
        Me.ddlVariablesEmailBody = New System.Windows.Forms.ComboBox()
        Me.txbEmailBody = New System.Windows.Forms.TextBox()
        Me.Balken13 = New System.Windows.Forms.PictureBox()
        Me.PictureBox13 = New System.Windows.Forms.PictureBox()
        Me.txbEmailBetreff = New System.Windows.Forms.TextBox()
        Me.Label89 = New System.Windows.Forms.Label()
        Me.txbEmailBCC = New System.Windows.Forms.TextBox()
        Me.Label88 = New System.Windows.Forms.Label()
        Me.Label87 = New System.Windows.Forms.Label()
        Me.Label86 = New System.Windows.Forms.Label()
        Me.ddlVariablesEmailVon = New System.Windows.Forms.ComboBox()
        Me.ddlVariablesEmailAn = New System.Windows.Forms.ComboBox()
        Me.ddlVariablesEmailCC = New System.Windows.Forms.ComboBox()
        Me.ddlVariablesEmailBCC = New System.Windows.Forms.ComboBox()
        Me.GenerelleEinstellungenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SMTPServerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlPrint = New System.Windows.Forms.Panel()
        Me.chbPrintDuplex = New System.Windows.Forms.CheckBox()
        Me.chbPrintColor = New System.Windows.Forms.CheckBox()
        Me.ddlPrinter = New System.Windows.Forms.ComboBox()
        Me.Label90 = New System.Windows.Forms.Label()
        Me.Label91 = New System.Windows.Forms.Label()
        Me.Label92 = New System.Windows.Forms.Label()
        Me.Label93 = New System.Windows.Forms.Label()
        Me.Label94 = New System.Windows.Forms.Label()
        Me.chbPrint = New System.Windows.Forms.CheckBox()
        Me.txbPrintCopies = New System.Windows.Forms.TextBox()
        Me.balken12 = New System.Windows.Forms.PictureBox()
        Me.PictureBox14 = New System.Windows.Forms.PictureBox()
        Me.Label84 = New System.Windows.Forms.Label()
        Me.ddlPrintDuplexAusrichtung = New System.Windows.Forms.ComboBox()
        Me.chbPrintAllPages = New System.Windows.Forms.CheckBox()
        Me.Label97 = New System.Windows.Forms.Label()
        Me.Label96 = New System.Windows.Forms.Label()
        Me.txbPrintToPage = New System.Windows.Forms.TextBox()
        Me.Label95 = New System.Windows.Forms.Label()
        Me.txbPrintFromPage = New System.Windows.Forms.TextBox()
        Me.Label118 = New System.Windows.Forms.Label()
        Me.Label117 = New System.Windows.Forms.Label()
        Me.Label116 = New System.Windows.Forms.Label()
        Me.Label115 = New System.Windows.Forms.Label()
        Me.Label113 = New System.Windows.Forms.Label()
        Me.Label112 = New System.Windows.Forms.Label()
        Me.Label103 = New System.Windows.Forms.Label()
        Me.Label100 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label102 = New System.Windows.Forms.Label()
        Me.chbBC7Hold = New System.Windows.Forms.CheckBox()
        Me.chbBC6Hold = New System.Windows.Forms.CheckBox()
        Me.chbBC5Hold = New System.Windows.Forms.CheckBox()
        Me.chbBC4Hold = New System.Windows.Forms.CheckBox()
        Me.chbBC3Hold = New System.Windows.Forms.CheckBox()
        Me.chbBC2Hold = New System.Windows.Forms.CheckBox()
        Me.Label124 = New System.Windows.Forms.Label()
        Me.chbBC1Hold = New System.Windows.Forms.CheckBox()
        Me.ddlPrintCopies = New System.Windows.Forms.ComboBox()
        Me.RegistrierungToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.chbPrintAutorotate = New System.Windows.Forms.CheckBox()
        Me.Label126 = New System.Windows.Forms.Label()
        Me.ddlPrinter5 = New System.Windows.Forms.ComboBox()
        Me.ddlPrinter4 = New System.Windows.Forms.ComboBox()
        Me.ddlPrinter3 = New System.Windows.Forms.ComboBox()
        Me.ddlPrinter2 = New System.Windows.Forms.ComboBox()
        Me.chbMorePrinters = New System.Windows.Forms.CheckBox()
        Me.rdbFileExistInsertBeforeFirst = New System.Windows.Forms.RadioButton()
        Me.rdbFileExistInsertAfterLast = New System.Windows.Forms.RadioButton()
        Me.rdbFileExistCreateNewFile = New System.Windows.Forms.RadioButton()
        Me.rdbFileExistOverwrite = New System.Windows.Forms.RadioButton()
        Me.Label127 = New System.Windows.Forms.Label()
        Me.chbPageCountFinalPDF = New System.Windows.Forms.CheckBox()
        Me.DocumentTesterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblAddBarcode5 = New System.Windows.Forms.Label()
        Me.lblAddBarcode4 = New System.Windows.Forms.Label()
        Me.lblAddBarcode3 = New System.Windows.Forms.Label()
        Me.lblAddBarcode2 = New System.Windows.Forms.Label()
        Me.btnSetChosenFolderStorePath = New System.Windows.Forms.Button()
        Me.fbdSetChosenPathStorePath = New System.Windows.Forms.FolderBrowserDialog()
        Me.lblAttentionOutputFormat = New System.Windows.Forms.Label()
        Me.btnStoreFileSecondLocation = New System.Windows.Forms.Button()
        Me.txbStoreFileSecondLocation = New System.Windows.Forms.TextBox()
        Me.Label128 = New System.Windows.Forms.Label()
        Me.fbdStoreFileSecondLocation = New System.Windows.Forms.FolderBrowserDialog()
        Me.btnDeleteStoreSecondFile = New System.Windows.Forms.Button()
        Me.balken16 = New System.Windows.Forms.PictureBox()
        Me.PictureBox16 = New System.Windows.Forms.PictureBox()
        Me.pnlInputFolder = New System.Windows.Forms.Panel()
        Me.Label119 = New System.Windows.Forms.Label()
        Me.pnlInputMail = New System.Windows.Forms.Panel()
        Me.balken17 = New System.Windows.Forms.PictureBox()
        Me.PictureBox17 = New System.Windows.Forms.PictureBox()
        Me.BarcodepageGeneratorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.chbOcrActive = New System.Windows.Forms.CheckBox()
        Me.chbDeleteProcessedFileAfterPrint = New System.Windows.Forms.CheckBox()
        Me.chbDeleteProcessedFileAfterMail = New System.Windows.Forms.CheckBox()
        Me.chbDeleteEmptyPageIf1Page = New System.Windows.Forms.CheckBox()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.ddlStampVariables = New System.Windows.Forms.ComboBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txbTextfieldHigh = New System.Windows.Forms.TextBox()
        Me.txbTextfieldWidth = New System.Windows.Forms.TextBox()
        Me.txbTextfieldDistanceLeft = New System.Windows.Forms.TextBox()
        Me.txbTextfieldDistanceBottom = New System.Windows.Forms.TextBox()
        Me.txbTextfieldBackgroundColor = New System.Windows.Forms.TextBox()
        Me.txbTextfieldBorderColor = New System.Windows.Forms.TextBox()
        Me.txbTextfieldFontColor = New System.Windows.Forms.TextBox()
        Me.txbTextfieldFontsize = New System.Windows.Forms.TextBox()
        Me.txbTextfieldText = New System.Windows.Forms.TextBox()
        Me.txbTextfieldName = New System.Windows.Forms.TextBox()
        Me.chbAddTextfield = New System.Windows.Forms.CheckBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.chbFillIdentstempel = New System.Windows.Forms.CheckBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.txbIdentstempelRadius = New System.Windows.Forms.TextBox()
        Me.txbIdentstempelDistanceLeft = New System.Windows.Forms.TextBox()
        Me.txbIdentstempelDistnaceBottom = New System.Windows.Forms.TextBox()
        Me.txbIdentstempelLineColor = New System.Windows.Forms.TextBox()
        Me.chbAddIdenstempel = New System.Windows.Forms.CheckBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.chbPageNumberingMax = New System.Windows.Forms.CheckBox()
        Me.Label144 = New System.Windows.Forms.Label()
        Me.txbPageNumberingPost = New System.Windows.Forms.TextBox()
        Me.Label139 = New System.Windows.Forms.Label()
        Me.txbPageNumberingPre = New System.Windows.Forms.TextBox()
        Me.Label140 = New System.Windows.Forms.Label()
        Me.Label141 = New System.Windows.Forms.Label()
        Me.Label142 = New System.Windows.Forms.Label()
        Me.Label143 = New System.Windows.Forms.Label()
        Me.txbPageNumberingDistanceLeft = New System.Windows.Forms.TextBox()
        Me.txbPageNumberingDistanceBottom = New System.Windows.Forms.TextBox()
        Me.txbPageNumberingSize = New System.Windows.Forms.TextBox()
        Me.chbPageNumbering = New System.Windows.Forms.CheckBox()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Label150 = New System.Windows.Forms.Label()
        Me.Label149 = New System.Windows.Forms.Label()
        Me.txbImageStampFaktor = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label145 = New System.Windows.Forms.Label()
        Me.Label146 = New System.Windows.Forms.Label()
        Me.Label147 = New System.Windows.Forms.Label()
        Me.Label148 = New System.Windows.Forms.Label()
        Me.txbImageStampDistanceLeft = New System.Windows.Forms.TextBox()
        Me.txbImageStampDistanceBottom = New System.Windows.Forms.TextBox()
        Me.txbImageStampFile = New System.Windows.Forms.TextBox()
        Me.chbImageStamp = New System.Windows.Forms.CheckBox()
        Me.ofdImageStamp = New System.Windows.Forms.OpenFileDialog()
        Me.chbAddImageStampEveryPage = New System.Windows.Forms.CheckBox()
        Me.lblEnt1 = New System.Windows.Forms.Label()
        Me.Label155 = New System.Windows.Forms.Label()
        Me.Label154 = New System.Windows.Forms.Label()
        Me.txbMultiThreadsStartPages = New System.Windows.Forms.TextBox()
        Me.Label153 = New System.Windows.Forms.Label()
        Me.Label152 = New System.Windows.Forms.Label()
        Me.Label151 = New System.Windows.Forms.Label()
        Me.ddlMaxThreads = New System.Windows.Forms.ComboBox()
        Me.chbBCOrdering = New System.Windows.Forms.CheckBox()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.TabPage6 = New System.Windows.Forms.TabPage()
        Me.TabPage7 = New System.Windows.Forms.TabPage()
        Me.TabPage8 = New System.Windows.Forms.TabPage()
        Me.Label159 = New System.Windows.Forms.Label()
        Me.txbOCRZone7RegExGroup = New System.Windows.Forms.TextBox()
        Me.txbOCRZone7RegEx = New System.Windows.Forms.TextBox()
        Me.ddlOCRZone7Language = New System.Windows.Forms.ComboBox()
        Me.txbOCRZone7Coordinates = New System.Windows.Forms.TextBox()
        Me.btnOCRZone7 = New System.Windows.Forms.Button()
        Me.chbOCRZone7 = New System.Windows.Forms.CheckBox()
        Me.txbOCRZone6RegExGroup = New System.Windows.Forms.TextBox()
        Me.txbOCRZone6RegEx = New System.Windows.Forms.TextBox()
        Me.ddlOCRZone6Language = New System.Windows.Forms.ComboBox()
        Me.txbOCRZone6Coordinates = New System.Windows.Forms.TextBox()
        Me.btnOCRZone6 = New System.Windows.Forms.Button()
        Me.chbOCRZone6 = New System.Windows.Forms.CheckBox()
        Me.txbOCRZone5RegExGroup = New System.Windows.Forms.TextBox()
        Me.txbOCRZone5RegEx = New System.Windows.Forms.TextBox()
        Me.ddlOCRZone5Language = New System.Windows.Forms.ComboBox()
        Me.txbOCRZone5Coordinates = New System.Windows.Forms.TextBox()
        Me.btnOCRZone5 = New System.Windows.Forms.Button()
        Me.chbOCRZone5 = New System.Windows.Forms.CheckBox()
        Me.txbOCRZone4RegExGroup = New System.Windows.Forms.TextBox()
        Me.txbOCRZone4RegEx = New System.Windows.Forms.TextBox()
        Me.ddlOCRZone4Language = New System.Windows.Forms.ComboBox()
        Me.txbOCRZone4Coordinates = New System.Windows.Forms.TextBox()
        Me.btnOCRZone4 = New System.Windows.Forms.Button()
        Me.chbOCRZone4 = New System.Windows.Forms.CheckBox()
        Me.txbOCRZone3RegExGroup = New System.Windows.Forms.TextBox()
        Me.txbOCRZone3RegEx = New System.Windows.Forms.TextBox()
        Me.ddlOCRZone3Language = New System.Windows.Forms.ComboBox()
        Me.txbOCRZone3Coordinates = New System.Windows.Forms.TextBox()
        Me.btnOCRZone3 = New System.Windows.Forms.Button()
        Me.chbOCRZone3 = New System.Windows.Forms.CheckBox()
        Me.txbOCRZone2RegExGroup = New System.Windows.Forms.TextBox()
        Me.txbOCRZone2RegEx = New System.Windows.Forms.TextBox()
        Me.ddlOCRZone2Language = New System.Windows.Forms.ComboBox()
        Me.txbOCRZone2Coordinates = New System.Windows.Forms.TextBox()
        Me.btnOCRZone2 = New System.Windows.Forms.Button()
        Me.chbOCRZone2 = New System.Windows.Forms.CheckBox()
        Me.Label163 = New System.Windows.Forms.Label()
        Me.Label162 = New System.Windows.Forms.Label()
        Me.Label161 = New System.Windows.Forms.Label()
        Me.txbOCRZone1RegExGroup = New System.Windows.Forms.TextBox()
        Me.txbOCRZone1RegEx = New System.Windows.Forms.TextBox()
        Me.ddlOCRZone1Language = New System.Windows.Forms.ComboBox()
        Me.txbOCRZone1Coordinates = New System.Windows.Forms.TextBox()
        Me.btnOCRZone1 = New System.Windows.Forms.Button()
        Me.Label160 = New System.Windows.Forms.Label()
        Me.chbOCRZone1 = New System.Windows.Forms.CheckBox()
        Me.btnOCRZoneShowZones = New System.Windows.Forms.Button()
        Me.PictureBox15 = New System.Windows.Forms.PictureBox()
        Me.llbRegexDocu = New System.Windows.Forms.LinkLabel()
        Me.Label122 = New System.Windows.Forms.Label()
        Me.llbRegexTester = New System.Windows.Forms.LinkLabel()
        Me.txbRegexPattern7 = New System.Windows.Forms.TextBox()
        Me.txbRegexPattern6 = New System.Windows.Forms.TextBox()
        Me.txbRegexPattern5 = New System.Windows.Forms.TextBox()
        Me.txbRegexPattern4 = New System.Windows.Forms.TextBox()
        Me.txbRegexPattern3 = New System.Windows.Forms.TextBox()
        Me.txbRegexPattern2 = New System.Windows.Forms.TextBox()
        Me.txbRegexPattern1 = New System.Windows.Forms.TextBox()
        Me.lbl7 = New System.Windows.Forms.Label()
        Me.lbl6 = New System.Windows.Forms.Label()
        Me.lbl5 = New System.Windows.Forms.Label()
        Me.lbl4 = New System.Windows.Forms.Label()
        Me.lbl3 = New System.Windows.Forms.Label()
        Me.lbl2 = New System.Windows.Forms.Label()
        Me.Label104 = New System.Windows.Forms.Label()
        Me.Label105 = New System.Windows.Forms.Label()
        Me.Label106 = New System.Windows.Forms.Label()
        Me.Label107 = New System.Windows.Forms.Label()
        Me.Label108 = New System.Windows.Forms.Label()
        Me.Label109 = New System.Windows.Forms.Label()
        Me.Label110 = New System.Windows.Forms.Label()
        Me.txbRegexGroup7 = New System.Windows.Forms.TextBox()
        Me.chbRegex7 = New System.Windows.Forms.CheckBox()
        Me.txbRegexGroup6 = New System.Windows.Forms.TextBox()
        Me.chbRegex6 = New System.Windows.Forms.CheckBox()
        Me.txbRegexGroup5 = New System.Windows.Forms.TextBox()
        Me.chbRegex5 = New System.Windows.Forms.CheckBox()
        Me.txbRegexGroup4 = New System.Windows.Forms.TextBox()
        Me.chbRegex4 = New System.Windows.Forms.CheckBox()
        Me.txbRegexGroup3 = New System.Windows.Forms.TextBox()
        Me.chbRegex3 = New System.Windows.Forms.CheckBox()
        Me.txbRegexGroup2 = New System.Windows.Forms.TextBox()
        Me.chbRegex2 = New System.Windows.Forms.CheckBox()
        Me.Label111 = New System.Windows.Forms.Label()
        Me.txbRegexGroup1 = New System.Windows.Forms.TextBox()
        Me.lbl1 = New System.Windows.Forms.Label()
        Me.Label114 = New System.Windows.Forms.Label()
        Me.chbRegex1 = New System.Windows.Forms.CheckBox()
        Me.balken18 = New System.Windows.Forms.PictureBox()
        Me.PictureBox12 = New System.Windows.Forms.PictureBox()
        Me.pnlFax = New System.Windows.Forms.Panel()
        Me.chBFaxEmailAfterFax = New System.Windows.Forms.CheckBox()
        Me.Label171 = New System.Windows.Forms.Label()
        Me.chbFaxLPRinstalled = New System.Windows.Forms.CheckBox()
        Me.ddlFaxNumber = New System.Windows.Forms.ComboBox()
        Me.ddlFaxEmailTo = New System.Windows.Forms.ComboBox()
        Me.Label166 = New System.Windows.Forms.Label()
        Me.Label167 = New System.Windows.Forms.Label()
        Me.Label168 = New System.Windows.Forms.Label()
        Me.Label170 = New System.Windows.Forms.Label()
        Me.chbFaxSendFax = New System.Windows.Forms.CheckBox()
        Me.txbFaxIP = New System.Windows.Forms.TextBox()
        Me.Label98 = New System.Windows.Forms.Label()
        Me.lblEnt3 = New System.Windows.Forms.Label()
        Me.chbAddTextfieldEveryPage = New System.Windows.Forms.CheckBox()
        Me.txbOCRZone7CharWhitelist = New System.Windows.Forms.TextBox()
        Me.txbOCRZone6CharWhitelist = New System.Windows.Forms.TextBox()
        Me.txbOCRZone5CharWhitelist = New System.Windows.Forms.TextBox()
        Me.txbOCRZone4CharWhitelist = New System.Windows.Forms.TextBox()
        Me.txbOCRZone3CharWhitelist = New System.Windows.Forms.TextBox()
        Me.txbOCRZone2CharWhitelist = New System.Windows.Forms.TextBox()
        Me.txbOCRZone1CharWhitelist = New System.Windows.Forms.TextBox()
        Me.btnAddUmlauts = New System.Windows.Forms.Button()
        Me.btnAddDigits = New System.Windows.Forms.Button()
        Me.btnSmallLetters = New System.Windows.Forms.Button()
        Me.btnCapitalLetters = New System.Windows.Forms.Button()
        Me.txbCharWhitelist = New System.Windows.Forms.TextBox()
        Me.Label125 = New System.Windows.Forms.Label()
        Me.ViewLogfileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlESM = New System.Windows.Forms.Panel()
        Me.ddlESMSciptFile = New System.Windows.Forms.ComboBox()
        Me.txbESMScript = New System.Windows.Forms.TextBox()
        Me.rbtESMEnd = New System.Windows.Forms.RadioButton()
        Me.rbtESMBeforeStore = New System.Windows.Forms.RadioButton()
        Me.rbtESMStart = New System.Windows.Forms.RadioButton()
        Me.chbEnableESM = New System.Windows.Forms.CheckBox()
        Me.balken19 = New System.Windows.Forms.PictureBox()
        Me.PictureBox19 = New System.Windows.Forms.PictureBox()
        Me.ddlESMVariables = New System.Windows.Forms.ComboBox()
        Me.pnlPictureEnhancement = New System.Windows.Forms.Panel()
        Me.chbPicBitonalRemoveIsolatedDots2x2 = New System.Windows.Forms.CheckBox()
        Me.chbPicDespeckleMore = New System.Windows.Forms.CheckBox()
        Me.chbPicDespeckle = New System.Windows.Forms.CheckBox()
        Me.Label156 = New System.Windows.Forms.Label()
        Me.Label173 = New System.Windows.Forms.Label()
        Me.chbPicDelate8Directions = New System.Windows.Forms.CheckBox()
        Me.chbPicDelate4Directions = New System.Windows.Forms.CheckBox()
        Me.chbPictureEnhancement = New System.Windows.Forms.CheckBox()
        Me.Balken20 = New System.Windows.Forms.PictureBox()
        Me.PictureBox20 = New System.Windows.Forms.PictureBox()
        Me.chbPicRemoveHolePunch = New System.Windows.Forms.CheckBox()
        Me.chbPicAutoDeskew = New System.Windows.Forms.CheckBox()
        Me.chbPicFxBitonalErode8 = New System.Windows.Forms.CheckBox()
        Me.Label99 = New System.Windows.Forms.Label()
        Me.chbPicRemoveLinesVertical = New System.Windows.Forms.CheckBox()
        Me.chbPicRemoveLinesHorizontal = New System.Windows.Forms.CheckBox()
        Me.chbPicRemoveBlueComponent = New System.Windows.Forms.CheckBox()
        Me.chbPicRemoveGreenComponent = New System.Windows.Forms.CheckBox()
        Me.chbPicRemoveRedComponent = New System.Windows.Forms.CheckBox()
        Me.chbConvertToBW = New System.Windows.Forms.CheckBox()
        Me.txbPicBitonalTreshhold = New System.Windows.Forms.TextBox()
        Me.chbPicConvertTo8BppGrayScaleAdv = New System.Windows.Forms.CheckBox()
        Me.Label165 = New System.Windows.Forms.Label()
        Me.lblEnt4 = New System.Windows.Forms.Label()
        Me.lblExtractTextAsMetafilePageSeperator = New System.Windows.Forms.Label()
        Me.txbExtractTextAsMetafilePageSeperator = New System.Windows.Forms.TextBox()
        Me.chbExtractTextAsMetafile = New System.Windows.Forms.CheckBox()
        Me.DeactivateSecurityForLoopsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteLogfileDailyAt1amToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblLDAPserver5 = New System.Windows.Forms.Label()
        Me.txbLDAPserver5 = New System.Windows.Forms.TextBox()
        Me.lblLDAPserver4 = New System.Windows.Forms.Label()
        Me.txbLDAPserver4 = New System.Windows.Forms.TextBox()
        Me.lblLDAPserver3 = New System.Windows.Forms.Label()
        Me.txbLDAPserver3 = New System.Windows.Forms.TextBox()
        Me.lblLDAPserver2 = New System.Windows.Forms.Label()
        Me.txbLDAPserver2 = New System.Windows.Forms.TextBox()
        Me.lblLDAPserver = New System.Windows.Forms.Label()
        Me.txbLDAPserver = New System.Windows.Forms.TextBox()
        Me.lblLDAPRoot5 = New System.Windows.Forms.Label()
        Me.txbLDAProot5 = New System.Windows.Forms.TextBox()
        Me.lblLDAPRoot4 = New System.Windows.Forms.Label()
        Me.txbLDAProot4 = New System.Windows.Forms.TextBox()
        Me.lblLDAPRoot3 = New System.Windows.Forms.Label()
        Me.txbLDAProot3 = New System.Windows.Forms.TextBox()
        Me.lblLDAPRoot2 = New System.Windows.Forms.Label()
        Me.txbLDAProot2 = New System.Windows.Forms.TextBox()
        Me.lblLDAPping = New System.Windows.Forms.Label()
        Me.CheckForUpdatesInternetConnectionRequiredToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadBalancingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThisIsAMasterServerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThisIsASlaveServerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlSlave = New System.Windows.Forms.Panel()
        Me.Label174 = New System.Windows.Forms.Label()
        Me.Label175 = New System.Windows.Forms.Label()
        Me.lblmaster = New System.Windows.Forms.Label()
        Me.TabControl3 = New System.Windows.Forms.TabControl()
        Me.TabPage9 = New System.Windows.Forms.TabPage()
        Me.chbFixedPageRotation = New System.Windows.Forms.CheckBox()
        Me.grpPDFSettings = New System.Windows.Forms.GroupBox()
        Me.txbPDFStichwoerter = New System.Windows.Forms.TextBox()
        Me.ddlPDFStichwoerterVariables = New System.Windows.Forms.ComboBox()
        Me.txbPDFThema = New System.Windows.Forms.TextBox()
        Me.ddlPDFThemaVariables = New System.Windows.Forms.ComboBox()
        Me.txbPDFVerfasser = New System.Windows.Forms.TextBox()
        Me.ddlPDFVerfasserVariables = New System.Windows.Forms.ComboBox()
        Me.txbPDFTitel = New System.Windows.Forms.TextBox()
        Me.ddlPDFTitelVariables = New System.Windows.Forms.ComboBox()
        Me.Label58 = New System.Windows.Forms.Label()
        Me.Label57 = New System.Windows.Forms.Label()
        Me.Label56 = New System.Windows.Forms.Label()
        Me.Label55 = New System.Windows.Forms.Label()
        Me.ddlRotationDegrees = New System.Windows.Forms.ComboBox()
        Me.chbPdfRotation = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TabPage11 = New System.Windows.Forms.TabPage()
        Me.chbdsDigitalSign = New System.Windows.Forms.CheckBox()
        Me.btnDigitalCertificate = New System.Windows.Forms.Button()
        Me.DigitalCertificateExistsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblSignPDF = New System.Windows.Forms.Label()
        Me.txbChangeFileOwner = New System.Windows.Forms.TextBox()
        Me.ddlChangeFileOwner = New System.Windows.Forms.ComboBox()
        Me.chbChangeFileOwner = New System.Windows.Forms.CheckBox()
        Me.lblTotalpageCounterDigitsExample = New System.Windows.Forms.Label()
        Me.TabControl4 = New System.Windows.Forms.TabControl()
        Me.TabPage12 = New System.Windows.Forms.TabPage()
        Me.Label178 = New System.Windows.Forms.Label()
        Me.txbFolderResponseDelay = New System.Windows.Forms.TextBox()
        Me.Label172 = New System.Windows.Forms.Label()
        Me.chbUpfrontToPDF = New System.Windows.Forms.CheckBox()
        Me.Label121 = New System.Windows.Forms.Label()
        Me.Label120 = New System.Windows.Forms.Label()
        Me.txbFilterPath = New System.Windows.Forms.TextBox()
        Me.Label64 = New System.Windows.Forms.Label()
        Me.Label65 = New System.Windows.Forms.Label()
        Me.txbFilterFilename = New System.Windows.Forms.TextBox()
        Me.Label62 = New System.Windows.Forms.Label()
        Me.Label63 = New System.Windows.Forms.Label()
        Me.Label61 = New System.Windows.Forms.Label()
        Me.Label60 = New System.Windows.Forms.Label()
        Me.txbFolderpriority = New System.Windows.Forms.TextBox()
        Me.Label59 = New System.Windows.Forms.Label()
        Me.txbfileFilterOCR = New System.Windows.Forms.TextBox()
        Me.chbDeleteSource = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabPage13 = New System.Windows.Forms.TabPage()
        Me.btnTestString = New System.Windows.Forms.Button()
        Me.txbReadStringRegEx = New System.Windows.Forms.TextBox()
        Me.lblReadString = New System.Windows.Forms.Label()
        Me.rbtReadString = New System.Windows.Forms.RadioButton()
        Me.Label177 = New System.Windows.Forms.Label()
        Me.btnPanelPlusTest = New System.Windows.Forms.Button()
        Me.btnXstTest = New System.Windows.Forms.Button()
        Me.btnXmlTest = New System.Windows.Forms.Button()
        Me.txbReadASCIIRegEx = New System.Windows.Forms.TextBox()
        Me.lblReadASCIIRegEx = New System.Windows.Forms.Label()
        Me.rbtReadNothing = New System.Windows.Forms.RadioButton()
        Me.rbtReadOtherXml = New System.Windows.Forms.RadioButton()
        Me.rbtReadKyoXml = New System.Windows.Forms.RadioButton()
        Me.rbtReadXeroxXst = New System.Windows.Forms.RadioButton()
        Me.lblXeroxMeta = New System.Windows.Forms.Label()
        Me.TabPage14 = New System.Windows.Forms.TabPage()
        Me.Label176 = New System.Windows.Forms.Label()
        Me.chbPickLog = New System.Windows.Forms.CheckBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ddlLoglevel = New System.Windows.Forms.ComboBox()
        Me.txbReadStringFileExtension = New System.Windows.Forms.TextBox()
        Me.lblReadStringFileExtension = New System.Windows.Forms.Label()
        Me.TabPage15 = New System.Windows.Forms.TabPage()
        Me.ddlAddBarcodeStampVar = New System.Windows.Forms.ComboBox()
        Me.chbAddBarcodeStampEveryPage = New System.Windows.Forms.CheckBox()
        Me.Label180 = New System.Windows.Forms.Label()
        Me.txbAddBarcodeStampFaktor = New System.Windows.Forms.TextBox()
        Me.Label181 = New System.Windows.Forms.Label()
        Me.Label182 = New System.Windows.Forms.Label()
        Me.Label183 = New System.Windows.Forms.Label()
        Me.Label184 = New System.Windows.Forms.Label()
        Me.txbAddBarcodeStampDistLeft = New System.Windows.Forms.TextBox()
        Me.txbAddBarcodeStampDistTop = New System.Windows.Forms.TextBox()
        Me.txbAddBarcodeStampValue = New System.Windows.Forms.TextBox()
        Me.chbAddBarcodeStamp = New System.Windows.Forms.CheckBox()
        Me.lblServiceStatus = New System.Windows.Forms.Label()
        Me.Label185 = New System.Windows.Forms.Label()
        Me.txbEmailMaxAttachmentSize = New System.Windows.Forms.TextBox()
        Me.Label179 = New System.Windows.Forms.Label()
        Me.chbEmailCheckAttachmentSize = New System.Windows.Forms.CheckBox()
        Me.txbReplaceCharacterZone7 = New System.Windows.Forms.TextBox()
        Me.chbDeleteBlanksZone7 = New System.Windows.Forms.CheckBox()
        Me.txbReplaceCharacterZone6 = New System.Windows.Forms.TextBox()
        Me.chbDeleteBlanksZone6 = New System.Windows.Forms.CheckBox()
        Me.txbReplaceCharacterZone5 = New System.Windows.Forms.TextBox()
        Me.chbDeleteBlanksZone5 = New System.Windows.Forms.CheckBox()
        Me.txbReplaceCharacterZone4 = New System.Windows.Forms.TextBox()
        Me.chbDeleteBlanksZone4 = New System.Windows.Forms.CheckBox()
        Me.txbReplaceCharacterZone3 = New System.Windows.Forms.TextBox()
        Me.chbDeleteBlanksZone3 = New System.Windows.Forms.CheckBox()
        Me.txbReplaceCharacterZone2 = New System.Windows.Forms.TextBox()
        Me.chbDeleteBlanksZone2 = New System.Windows.Forms.CheckBox()
        Me.txbReplaceCharacterZone1 = New System.Windows.Forms.TextBox()
        Me.chbDeleteBlanksZone1 = New System.Windows.Forms.CheckBox()
        Me.Label187 = New System.Windows.Forms.Label()
        Me.Label186 = New System.Windows.Forms.Label()
        Me.pnlDataExchanger = New System.Windows.Forms.Panel()
        Me.Label224 = New System.Windows.Forms.Label()
        Me.Balken21 = New System.Windows.Forms.PictureBox()
        Me.PictureBox21 = New System.Windows.Forms.PictureBox()
        Me.lstDataExchanger = New System.Windows.Forms.ListView()
        Me.colVariable = New System.Windows.Forms.ColumnHeader()
        Me.colCommand = New System.Windows.Forms.ColumnHeader()
        Me.colValue1 = New System.Windows.Forms.ColumnHeader()
        Me.colValue2 = New System.Windows.Forms.ColumnHeader()
        Me.pcbMetadataPlus = New System.Windows.Forms.PictureBox()
        Me.ddlNewDataExchangerCommand = New System.Windows.Forms.ComboBox()
        Me.ddlNewDataExchangerVariable = New System.Windows.Forms.ComboBox()
        Me.txbNewDataExchangerValue2 = New System.Windows.Forms.TextBox()
        Me.txbNewDataExchangerValue1 = New System.Windows.Forms.TextBox()
        Me.lblNewDataExchangerValue2 = New System.Windows.Forms.Label()
        Me.lblNewDataExchangerValue1 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pcbMetadataMinus = New System.Windows.Forms.PictureBox()
        Me.PictureBox7 = New System.Windows.Forms.PictureBox()
        Me.chbMakePDFA = New System.Windows.Forms.CheckBox()
        Me.ddlPDF_A_Standard = New System.Windows.Forms.ComboBox()
        Me.Label188 = New System.Windows.Forms.Label()
        Me.txbBlankSpaceDetectorValue = New System.Windows.Forms.TextBox()
        Me.pnlCloud = New System.Windows.Forms.Panel()
        Me.chbCloudGoogleDriveActive = New System.Windows.Forms.CheckBox()
        Me.balken22 = New System.Windows.Forms.PictureBox()
        Me.PictureBox22 = New System.Windows.Forms.PictureBox()
        Me.TabControl5 = New System.Windows.Forms.TabControl()
        Me.TabPage16 = New System.Windows.Forms.TabPage()
        Me.TabPage17 = New System.Windows.Forms.TabPage()
        Me.Label190 = New System.Windows.Forms.Label()
        Me.btnGDriveAuthorize = New System.Windows.Forms.Button()
        Me.ddlCloudGdriveVariablesFilename = New System.Windows.Forms.ComboBox()
        Me.ddlCloudGdriveVariablesFoldername = New System.Windows.Forms.ComboBox()
        Me.txbCloudGDriveFilename = New System.Windows.Forms.TextBox()
        Me.txbCloudGDriveFolder = New System.Windows.Forms.TextBox()
        Me.Label191 = New System.Windows.Forms.Label()
        Me.Label189 = New System.Windows.Forms.Label()
        Me.chbCloudSharepointRenameIfExists = New System.Windows.Forms.CheckBox()
        Me.chbCloudSharepointOverwriteIfExists = New System.Windows.Forms.CheckBox()
        Me.txbCloudSharepointURI = New System.Windows.Forms.TextBox()
        Me.Label194 = New System.Windows.Forms.Label()
        Me.Label195 = New System.Windows.Forms.Label()
        Me.ddlCloudSharePointVariablesFilename = New System.Windows.Forms.ComboBox()
        Me.ddlCloudSharePointVariablesFoldername = New System.Windows.Forms.ComboBox()
        Me.txbCloudSharepointFilename = New System.Windows.Forms.TextBox()
        Me.txbCloudSharepointFoldername = New System.Windows.Forms.TextBox()
        Me.Label192 = New System.Windows.Forms.Label()
        Me.Label193 = New System.Windows.Forms.Label()
        Me.chbCloudSharepointActive = New System.Windows.Forms.CheckBox()
        Me.txbCloudSharepointUserpassword = New System.Windows.Forms.TextBox()
        Me.txbCloudSharepointUseremail = New System.Windows.Forms.TextBox()
        Me.Label196 = New System.Windows.Forms.Label()
        Me.Label197 = New System.Windows.Forms.Label()
        Me.TabPage18 = New System.Windows.Forms.TabPage()
        Me.txbCloudDropboxAccessToken = New System.Windows.Forms.TextBox()
        Me.DropboxAccessTokenLabel = New System.Windows.Forms.Label()
        Me.ddlCloudDropboxVariablesFilename = New System.Windows.Forms.ComboBox()
        Me.ddlCloudDropboxVariablesFoldername = New System.Windows.Forms.ComboBox()
        Me.txbCloudDropboxFilename = New System.Windows.Forms.TextBox()
        Me.txbCloudDropboxFoldername = New System.Windows.Forms.TextBox()
        Me.Label198 = New System.Windows.Forms.Label()
        Me.Label199 = New System.Windows.Forms.Label()
        Me.chbCloudDropboxEnabled = New System.Windows.Forms.CheckBox()
        Me.chbCloudDropboxRenameIfExist = New System.Windows.Forms.CheckBox()
        Me.chbCloudDropboxOverwriteIfExists = New System.Windows.Forms.CheckBox()
        Me.chbAttachMetadataFileToPDF = New System.Windows.Forms.CheckBox()
        Me.ddlCloudGdriveFolderBrowser = New System.Windows.Forms.ComboBox()
        Me.Label200 = New System.Windows.Forms.Label()
        Me.TabPage19 = New System.Windows.Forms.TabPage()
        Me.ddlCloudFtpBasefolder = New System.Windows.Forms.ComboBox()
        Me.Label205 = New System.Windows.Forms.Label()
        Me.txbCloudFtpPassword = New System.Windows.Forms.TextBox()
        Me.Label204 = New System.Windows.Forms.Label()
        Me.chbCloudFtpRenameIfExist = New System.Windows.Forms.CheckBox()
        Me.chbCloudFtpOverwriteIfExists = New System.Windows.Forms.CheckBox()
        Me.txbCloudFtpUsername = New System.Windows.Forms.TextBox()
        Me.Label201 = New System.Windows.Forms.Label()
        Me.ddlCloudFtpVariablesFilename = New System.Windows.Forms.ComboBox()
        Me.ddlCloudFtpVariablesFoldername = New System.Windows.Forms.ComboBox()
        Me.txbCloudFtpFilename = New System.Windows.Forms.TextBox()
        Me.txbCloudFtpFoldername = New System.Windows.Forms.TextBox()
        Me.Label202 = New System.Windows.Forms.Label()
        Me.Label203 = New System.Windows.Forms.Label()
        Me.chbCloudFtpActiv = New System.Windows.Forms.CheckBox()
        Me.txbCloudFtpServerAddress = New System.Windows.Forms.TextBox()
        Me.Label206 = New System.Windows.Forms.Label()
        Me.chbCloudDeleteFileAfterProcess = New System.Windows.Forms.CheckBox()
        Me.chbCloudGDriveRenameFileIfExist = New System.Windows.Forms.CheckBox()
        Me.ddlCloudSharepointBaseFolder = New System.Windows.Forms.ComboBox()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenASupportTicketToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoteSupportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AdministratorGuideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.chbBlankPageSplitting = New System.Windows.Forms.CheckBox()
        Me.txbDeletePagesWithSpecificTextRegEx3G = New System.Windows.Forms.TextBox()
        Me.txbDeletePagesWithSpecificTextRegEx3 = New System.Windows.Forms.TextBox()
        Me.Label210 = New System.Windows.Forms.Label()
        Me.txbDeletePagesWithSpecificTextRegEx2G = New System.Windows.Forms.TextBox()
        Me.txbDeletePagesWithSpecificTextRegEx2 = New System.Windows.Forms.TextBox()
        Me.Label209 = New System.Windows.Forms.Label()
        Me.txbDeletePagesWithSpecificTextRegEx1G = New System.Windows.Forms.TextBox()
        Me.Label208 = New System.Windows.Forms.Label()
        Me.Label207 = New System.Windows.Forms.Label()
        Me.txbDeletePagesWithSpecificTextRegEx1 = New System.Windows.Forms.TextBox()
        Me.chbDeletePagesWithSpecificText = New System.Windows.Forms.CheckBox()
        Me.CreateConfigurationBackupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblEnt5 = New System.Windows.Forms.Label()
        Me.chbPicFXEdgeEnhance = New System.Windows.Forms.CheckBox()
        Me.ddlLoggedInUserFromVar = New System.Windows.Forms.ComboBox()
        Me.lblLDAPLoggedInUSerFromVar = New System.Windows.Forms.Label()
        Me.pnlIpaInpunt = New System.Windows.Forms.Panel()
        Me.lblInputIntegration = New System.Windows.Forms.Label()
        Me.lblIntegrationName = New System.Windows.Forms.Label()
        Me.txbIpaDesktopClient_ProcessName = New System.Windows.Forms.TextBox()
        Me.chbIpaDesktopClient_activ = New System.Windows.Forms.CheckBox()
        Me.balken23 = New System.Windows.Forms.PictureBox()
        Me.PictureBox23 = New System.Windows.Forms.PictureBox()
        Me.chbCloudSharepointOnline = New System.Windows.Forms.CheckBox()
        Me.chbInputMoveFileAfterProcess = New System.Windows.Forms.CheckBox()
        Me.txbInputMoveFileAfterProcessFoldername = New System.Windows.Forms.TextBox()
        Me.btnInputMoveFileAfterProcessSelectFolder = New System.Windows.Forms.Button()
        Me.fbdchbInputMoveFileAfterProcessSelectFolder = New System.Windows.Forms.FolderBrowserDialog()
        Me.txbFileFormatNotConvertableFolder = New System.Windows.Forms.TextBox()
        Me.Label214 = New System.Windows.Forms.Label()
        Me.Label213 = New System.Windows.Forms.Label()
        Me.txbFileFormatNotConvertableEmail = New System.Windows.Forms.TextBox()
        Me.chbFileFormatNotConvertableAlwaysMail = New System.Windows.Forms.CheckBox()
        Me.chbChangeFolderOwner = New System.Windows.Forms.CheckBox()
        Me.Label216 = New System.Windows.Forms.Label()
        Me.txbBC7IsJobSplitterValue = New System.Windows.Forms.TextBox()
        Me.chbBC7IsJobSplitter = New System.Windows.Forms.CheckBox()
        Me.balken24 = New System.Windows.Forms.PictureBox()
        Me.PictureBox24 = New System.Windows.Forms.PictureBox()
        Me.pnlXerox = New System.Windows.Forms.Panel()
        Me.Label211 = New System.Windows.Forms.Label()
        Me.Label212 = New System.Windows.Forms.Label()
        Me.Label217 = New System.Windows.Forms.Label()
        Me.txbXeroxEmbProcessname = New System.Windows.Forms.TextBox()
        Me.chbXeroxEmbActive = New System.Windows.Forms.CheckBox()
        Me.ddlXeroxEmbAusgabefarbe = New System.Windows.Forms.ComboBox()
        Me.Label221 = New System.Windows.Forms.Label()
        Me.Label220 = New System.Windows.Forms.Label()
        Me.Label219 = New System.Windows.Forms.Label()
        Me.ddlXeroxEmbVorlagenaufdruck = New System.Windows.Forms.ComboBox()
        Me.Label218 = New System.Windows.Forms.Label()
        Me.txbXeroxEmbDescription = New System.Windows.Forms.TextBox()
        Me.Label226 = New System.Windows.Forms.Label()
        Me.ddlXeroxEmbXst = New System.Windows.Forms.ComboBox()
        Me.Label225 = New System.Windows.Forms.Label()
        Me.ddlXeroxEmbVorlagenformat = New System.Windows.Forms.ComboBox()
        Me.Label223 = New System.Windows.Forms.Label()
        Me.Label222 = New System.Windows.Forms.Label()
        Me.ddlXeroxEmbAuflösung = New System.Windows.Forms.ComboBox()
        Me.Label228 = New System.Windows.Forms.Label()
        Me.ddlXeroxEmbOutputformat = New System.Windows.Forms.ComboBox()
        Me.Label227 = New System.Windows.Forms.Label()
        Me.TabPage20 = New System.Windows.Forms.TabPage()
        Me.txbCloudWebdavPort = New System.Windows.Forms.TextBox()
        Me.Label232 = New System.Windows.Forms.Label()
        Me.txbCloudWebdavUrl = New System.Windows.Forms.TextBox()
        Me.Label229 = New System.Windows.Forms.Label()
        Me.txbCloudWebdavPassword = New System.Windows.Forms.TextBox()
        Me.Label230 = New System.Windows.Forms.Label()
        Me.txbCloudWebdavUsername = New System.Windows.Forms.TextBox()
        Me.Label231 = New System.Windows.Forms.Label()
        Me.chbCloudWebdavEnabled = New System.Windows.Forms.CheckBox()
        Me.chbJustMoveInputfileToOutputfolder = New System.Windows.Forms.CheckBox()
        Me.Label233 = New System.Windows.Forms.Label()
        Me.pnlElneLin = New System.Windows.Forms.Panel()
        Me.chbDAenabled = New System.Windows.Forms.CheckBox()
        Me.balken25 = New System.Windows.Forms.PictureBox()
        Me.PictureBox25 = New System.Windows.Forms.PictureBox()
        Me.chbScaleImageEnabled = New System.Windows.Forms.CheckBox()
        Me.Label238 = New System.Windows.Forms.Label()
        Me.txbScaleImageWidthThreshold = New System.Windows.Forms.TextBox()
        Me.txbScaleImageHeightTarget = New System.Windows.Forms.TextBox()
        Me.Label236 = New System.Windows.Forms.Label()
        Me.Label239 = New System.Windows.Forms.Label()
        Me.txbScaleImageHeightThreshold = New System.Windows.Forms.TextBox()
        Me.txbScaleImageWidthTarget = New System.Windows.Forms.TextBox()
        Me.Label237 = New System.Windows.Forms.Label()
        Me.Label235 = New System.Windows.Forms.Label()
        Me.ddlScaleImageInterpolation = New System.Windows.Forms.ComboBox()
        Me.Label240 = New System.Windows.Forms.Label()
        Me.TabControl6 = New System.Windows.Forms.TabControl()
        Me.tabImageEnhancementBasic = New System.Windows.Forms.TabPage()
        Me.tabImageEnhancementScaleImages = New System.Windows.Forms.TabPage()
        Me.tabImageEnhancementRemoveColors = New System.Windows.Forms.TabPage()
        Me.Label164 = New System.Windows.Forms.Label()
        Me.Label246 = New System.Windows.Forms.Label()
        Me.Label245 = New System.Windows.Forms.Label()
        Me.Label244 = New System.Windows.Forms.Label()
        Me.Label243 = New System.Windows.Forms.Label()
        Me.Label242 = New System.Windows.Forms.Label()
        Me.Label241 = New System.Windows.Forms.Label()
        Me.txbScaleImageResolution = New System.Windows.Forms.TextBox()
        Me.Label249 = New System.Windows.Forms.Label()
        Me.lblEnt2 = New System.Windows.Forms.Label()
        Me.chbTMActive = New System.Windows.Forms.CheckBox()
        Me.TabControl7 = New System.Windows.Forms.TabControl()
        Me.TabNewTM = New System.Windows.Forms.TabPage()
        Me.txbTemplateManagerTemplateDB = New System.Windows.Forms.TextBox()
        Me.Label250 = New System.Windows.Forms.Label()
        Me.chbTemplateManagerNutzen = New System.Windows.Forms.CheckBox()
        Me.TabOldTM = New System.Windows.Forms.TabPage()
        Me.Label101 = New System.Windows.Forms.Label()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.TemplateName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Anker1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Anker2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Var1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Var2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Var3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Var4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Var5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Var6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Var7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.txbTemplateManagerTrainingspfad = New System.Windows.Forms.TextBox()
        Me.Label254 = New System.Windows.Forms.Label()
        Me.txbTemplateManagerMinimumConfidence = New System.Windows.Forms.TextBox()
        Me.Label253 = New System.Windows.Forms.Label()
        Me.txbTemplateManagerImageDB = New System.Windows.Forms.TextBox()
        Me.Label252 = New System.Windows.Forms.Label()
        Me.txbTemplateManagerDoctypeDB = New System.Windows.Forms.TextBox()
        Me.Label251 = New System.Windows.Forms.Label()
        Me.txbTemplateManagerEmail = New System.Windows.Forms.TextBox()
        Me.Label255 = New System.Windows.Forms.Label()
        Me.pcbStartTemplateManager = New System.Windows.Forms.PictureBox()
        Me.tabPdfSecurity = New System.Windows.Forms.TabPage()
        Me.chbPdfEncryptionCanModify = New System.Windows.Forms.CheckBox()
        Me.chbPdfEncryptionCanPrint = New System.Windows.Forms.CheckBox()
        Me.txbPdfEncryptionOwnerPass = New System.Windows.Forms.TextBox()
        Me.chbPdfEncryptionCanCopy = New System.Windows.Forms.CheckBox()
        Me.Label257 = New System.Windows.Forms.Label()
        Me.txbPdfEncryptionUserPass = New System.Windows.Forms.TextBox()
        Me.Label256 = New System.Windows.Forms.Label()
        Me.chbPdfEncryptionEnabled = New System.Windows.Forms.CheckBox()
        Me.chbPdfEncryptionCanFillFields = New System.Windows.Forms.CheckBox()
        Me.chbPdfEncryptionCanAddNotes = New System.Windows.Forms.CheckBox()
        Me.chbPdfEncryptionCanAssemble = New System.Windows.Forms.CheckBox()
        Me.chbPdfEncryptionCanCopyAccess = New System.Windows.Forms.CheckBox()
        Me.chbPdfEncryptionCanPrintFull = New System.Windows.Forms.CheckBox()
        Me.lblTifCompression = New System.Windows.Forms.Label()
        Me.ddlTifCompression = New System.Windows.Forms.ComboBox()
        Me.chbAddMetafileToEmailAsAttachment = New System.Windows.Forms.CheckBox()
        Me.chbPdfAdvancedImageCompressionColorDetection = New System.Windows.Forms.CheckBox()
        Me.TabPage21 = New System.Windows.Forms.TabPage()
        Me.Label258 = New System.Windows.Forms.Label()
        Me.Label260 = New System.Windows.Forms.Label()
        Me.txbBC1IsJobSplitterValue = New System.Windows.Forms.TextBox()
        Me.Label261 = New System.Windows.Forms.Label()
        Me.txbBC2IsJobSplitterValue = New System.Windows.Forms.TextBox()
        Me.Label262 = New System.Windows.Forms.Label()
        Me.txbBC3IsJobSplitterValue = New System.Windows.Forms.TextBox()
        Me.Label263 = New System.Windows.Forms.Label()
        Me.txbBC4IsJobSplitterValue = New System.Windows.Forms.TextBox()
        Me.Label264 = New System.Windows.Forms.Label()
        Me.txbBC5IsJobSplitterValue = New System.Windows.Forms.TextBox()
        Me.Label265 = New System.Windows.Forms.Label()
        Me.txbBC6IsJobSplitterValue = New System.Windows.Forms.TextBox()
        Me.Label266 = New System.Windows.Forms.Label()
        Me.txbZUGFeRD_Profil = New System.Windows.Forms.TextBox()
        Me.chbZUGFeRD = New System.Windows.Forms.CheckBox()
        Me.Label267 = New System.Windows.Forms.Label()
        Me.txbEmbeddFileEmbeddedFilename = New System.Windows.Forms.TextBox()
        Me.Label268 = New System.Windows.Forms.Label()
        Me.txbEmbeddFileExtension = New System.Windows.Forms.TextBox()
        Me.chbNoSecondMetafileIfScanToExistingPDF = New System.Windows.Forms.CheckBox()
        Me.chbConvertXmlToPDFDeleteXml = New System.Windows.Forms.CheckBox()
        Me.chbEmbeddFileInPdf = New System.Windows.Forms.CheckBox()
        Me.chbEmbeddFileDeleteAfter = New System.Windows.Forms.CheckBox()
        Me.Label269 = New System.Windows.Forms.Label()
        Me.txbHelperBCConvert1bppTreshold = New System.Windows.Forms.TextBox()
        Me.Label270 = New System.Windows.Forms.Label()
        Me.txbLDAPHomeDirExchange = New System.Windows.Forms.TextBox()
        Me.chbWriteXmlCopy = New System.Windows.Forms.CheckBox()
        Me.chbBC6IsJobSplitter = New System.Windows.Forms.CheckBox()
        Me.chbBC5IsJobSplitter = New System.Windows.Forms.CheckBox()
        Me.chbBC4IsJobSplitter = New System.Windows.Forms.CheckBox()
        Me.chbBC3IsJobSplitter = New System.Windows.Forms.CheckBox()
        Me.chbBC2IsJobSplitter = New System.Windows.Forms.CheckBox()
        Me.chbBC1IsJobSplitter = New System.Windows.Forms.CheckBox()
        Me.chbDeleteOrgFilepathAfterProcess = New System.Windows.Forms.CheckBox()
        Me.chbTheTextInEmailBody = New System.Windows.Forms.CheckBox()
        Me.chbWriteMetaDateToPDF = New System.Windows.Forms.CheckBox()
        Me.chbReadDatamatrixOnLastPage = New System.Windows.Forms.CheckBox()
        Me.chbSAPExportfileANSI = New System.Windows.Forms.CheckBox()
        Me.chbSwissQr = New System.Windows.Forms.CheckBox()
        Me.btnTMPath1 = New System.Windows.Forms.Button()
        Me.btnTMPath4 = New System.Windows.Forms.Button()
        Me.btnTMPath3 = New System.Windows.Forms.Button()
        Me.btnTMPath2 = New System.Windows.Forms.Button()
        Me.lblLDAPAdditionalField = New System.Windows.Forms.Label()
        Me.txbLDAPAdditionalField = New System.Windows.Forms.TextBox()
        Me.TabPage22 = New System.Windows.Forms.TabPage()
        Me.btnSelectWatchedFolder = New System.Windows.Forms.Button()
        Me.txbWatchedFolderToAdd = New System.Windows.Forms.TextBox()
        Me.Label259 = New System.Windows.Forms.Label()
        Me.pcbDeleteWatchedFolder = New System.Windows.Forms.PictureBox()
        Me.pcbAddWatchedFolder = New System.Windows.Forms.PictureBox()
        Me.lstWatchedFolder = New System.Windows.Forms.ListView()
        Me.Label271 = New System.Windows.Forms.Label()
        Me.RecreateWatchedFoldersFromDatabaseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.QueuedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ShowQueuedFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteAllQueuedFilesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.lblPagesProcessed = New System.Windows.Forms.Label()
        Me.Label273 = New System.Windows.Forms.Label()
        Me.Label272 = New System.Windows.Forms.Label()
        Me.ddlDocStoreBox = New System.Windows.Forms.ComboBox()
        Me.ddlDocStoreRoom = New System.Windows.Forms.ComboBox()
        Me.ddlDocStoreDoctype = New System.Windows.Forms.ComboBox()
        Me.Label274 = New System.Windows.Forms.Label()
        Me.txbDocstorePassword = New System.Windows.Forms.TextBox()
        Me.txbDocstoreUsername = New System.Windows.Forms.TextBox()
        Me.TabPage23 = New System.Windows.Forms.TabPage()
        Me.chbPDFUseMRCCompression = New System.Windows.Forms.CheckBox()
        Me.lblCompression = New System.Windows.Forms.Label()
        Me.chbQualAllGray = New System.Windows.Forms.CheckBox()
        Me.lblPack3 = New System.Windows.Forms.Label()
        Me.lblPack2 = New System.Windows.Forms.Label()
        Me.lblPack1 = New System.Windows.Forms.Label()
        Me.txbScaleFactor = New System.Windows.Forms.TextBox()
        Me.lblPackScale = New System.Windows.Forms.Label()
        Me.chbQualAllBW = New System.Windows.Forms.CheckBox()
        Me.txbQualGray = New System.Windows.Forms.TextBox()
        Me.txbQualColor = New System.Windows.Forms.TextBox()
        Me.lblPackQualGray = New System.Windows.Forms.Label()
        Me.lblPackQualColor = New System.Windows.Forms.Label()
        Me.chbPackPDF = New System.Windows.Forms.CheckBox()
        Me.chbLanguageV6 = New System.Windows.Forms.CheckedListBox()
        Me.lblOcrLanguanges = New System.Windows.Forms.LinkLabel()
        Me.chbFaxDeleteProcessedFileAfterFax = New System.Windows.Forms.CheckBox()
        Me.chbExtendMetadataFileIfExists = New System.Windows.Forms.CheckBox()
        Me.chbOverwriteMetadataFileIfExists = New System.Windows.Forms.CheckBox()
        Me.pnlIpaMetadata = New System.Windows.Forms.Panel()
        Me.ddlIPAMetadataSelector = New System.Windows.Forms.ComboBox()
        Me.txbIPAMetadataSelector = New System.Windows.Forms.TextBox()
        Me.TabPage10 = New System.Windows.Forms.TabPage()
        Me.chbToccoStoreInTocco = New System.Windows.Forms.CheckBox()
        Me.txbToccoXBusinessHeader = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.txbToccoUrl = New System.Windows.Forms.TextBox()
        Me.Label234 = New System.Windows.Forms.Label()
        Me.txbToccoApiKey = New System.Windows.Forms.TextBox()
        Me.Label247 = New System.Windows.Forms.Label()
        Me.txbToccoUser = New System.Windows.Forms.TextBox()
        Me.Label248 = New System.Windows.Forms.Label()
        Me.btnToccoTestConnection = New System.Windows.Forms.Button()
        Me.txbToccoInfoMail = New System.Windows.Forms.TextBox()
        Me.Label275 = New System.Windows.Forms.Label()
        Me.TabPage24 = New System.Windows.Forms.TabPage()
        Me.txbVitecInfoMail = New System.Windows.Forms.TextBox()
        Me.Label276 = New System.Windows.Forms.Label()
        Me.chbVitecStoreInVitec = New System.Windows.Forms.CheckBox()
        Me.Label277 = New System.Windows.Forms.Label()
        Me.txbVitecUrl = New System.Windows.Forms.TextBox()
        Me.Label278 = New System.Windows.Forms.Label()
        Me.txbVitecPass = New System.Windows.Forms.TextBox()
        Me.Label279 = New System.Windows.Forms.Label()
        Me.txbVitecUser = New System.Windows.Forms.TextBox()
        Me.Label280 = New System.Windows.Forms.Label()
        Me.chbVitecAdvertise = New System.Windows.Forms.CheckBox()
        Me.lblTifRes2 = New System.Windows.Forms.Label()
        Me.lblTifRes1 = New System.Windows.Forms.Label()
        Me.ddlDPIConvert2TIF = New System.Windows.Forms.ComboBox()
        Me.txbToccoResourcePk = New System.Windows.Forms.TextBox()
        Me.Label123 = New System.Windows.Forms.Label()
        Me.TabPage25 = New System.Windows.Forms.TabPage()
        Me.btnOmrTemplateCreator = New System.Windows.Forms.Button()
        Me.Label281 = New System.Windows.Forms.Label()
        Me.Label169 = New System.Windows.Forms.Label()
        Me.txbOmrCsvFilePath = New System.Windows.Forms.TextBox()
        Me.Label282 = New System.Windows.Forms.Label()
        Me.lblEnt6 = New System.Windows.Forms.Label()
        Me.TabPage26 = New System.Windows.Forms.TabPage()
        Me.btnOneDriveCreateAccessToken = New System.Windows.Forms.Button()
        Me.txbOneDriveClientID = New System.Windows.Forms.TextBox()
        Me.Label283 = New System.Windows.Forms.Label()
        Me.txbOneDrivePath = New System.Windows.Forms.TextBox()
        Me.Label285 = New System.Windows.Forms.Label()
        Me.txbOneDriveSecretValue = New System.Windows.Forms.TextBox()
        Me.Label284 = New System.Windows.Forms.Label()
        Me.txbOneDriveMsGraphAzureAdJson = New System.Windows.Forms.TextBox()
        Me.chbOneDriveActive = New System.Windows.Forms.CheckBox()
        Me.Label286 = New System.Windows.Forms.Label()
        Me.Label287 = New System.Windows.Forms.Label()
        Me.ddlCloudOneDriveVariablesFilename = New System.Windows.Forms.ComboBox()
        Me.Label137 = New System.Windows.Forms.Label()
        Me.chbWatchMailbox = New System.Windows.Forms.CheckBox()
        Me.TabControl8 = New System.Windows.Forms.TabControl()
        Me.TabPage27 = New System.Windows.Forms.TabPage()
        Me.Label136 = New System.Windows.Forms.Label()
        Me.txbCheckMailEveryXSeconds = New System.Windows.Forms.TextBox()
        Me.Label135 = New System.Windows.Forms.Label()
        Me.Label134 = New System.Windows.Forms.Label()
        Me.btnTestMailSettings = New System.Windows.Forms.Button()
        Me.ddlServertyp = New System.Windows.Forms.ComboBox()
        Me.Label129 = New System.Windows.Forms.Label()
        Me.chbSSL = New System.Windows.Forms.CheckBox()
        Me.Label131 = New System.Windows.Forms.Label()
        Me.txbPass = New System.Windows.Forms.TextBox()
        Me.Label132 = New System.Windows.Forms.Label()
        Me.txbUser = New System.Windows.Forms.TextBox()
        Me.Label133 = New System.Windows.Forms.Label()
        Me.txbMailServer = New System.Windows.Forms.TextBox()
        Me.TabPage28 = New System.Windows.Forms.TabPage()
        Me.TabPage29 = New System.Windows.Forms.TabPage()
        Me.Label157 = New System.Windows.Forms.Label()
        Me.txbEmailAttachmentMinimumSize = New System.Windows.Forms.TextBox()
        Me.Label158 = New System.Windows.Forms.Label()
        Me.chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted = New System.Windows.Forms.CheckBox()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.txbChangeEmailSubjectTo = New System.Windows.Forms.TextBox()
        Me.ddlChangeEmailSubjectTo = New System.Windows.Forms.ComboBox()
        Me.lblIMAPFolder = New System.Windows.Forms.Label()
        Me.txbEmailImapMoveToFolder = New System.Windows.Forms.TextBox()
        Me.Label215 = New System.Windows.Forms.Label()
        Me.txbEmailSaveAttachmentsInSeperateFolderName = New System.Windows.Forms.TextBox()
        Me.ddlVarEmailSaveAttachmentsInSeperateFolderName = New System.Windows.Forms.ComboBox()
        Me.chbEmailSaveAttachmentsInSeperateFolder = New System.Windows.Forms.CheckBox()
        Me.chbAttachMailbodyToFile = New System.Windows.Forms.CheckBox()
        Me.chbGetAlsoBodyOfEmail = New System.Windows.Forms.CheckBox()
        Me.chbDeleteMailAfterProcess = New System.Windows.Forms.CheckBox()
        Me.chbEmailExtFilter_activ = New System.Windows.Forms.CheckBox()
        Me.pnlEmailExtFilter = New System.Windows.Forms.Panel()
        Me.Label294 = New System.Windows.Forms.Label()
        Me.Label293 = New System.Windows.Forms.Label()
        Me.Label292 = New System.Windows.Forms.Label()
        Me.txbEmailExtFilter_RefusedBody = New System.Windows.Forms.TextBox()
        Me.Label291 = New System.Windows.Forms.Label()
        Me.txbEmailExtFilter_RefusedSubject = New System.Windows.Forms.TextBox()
        Me.chbEmailExtFilter_SendRefusedBackToSender = New System.Windows.Forms.CheckBox()
        Me.Label290 = New System.Windows.Forms.Label()
        Me.Label289 = New System.Windows.Forms.Label()
        Me.txbEmailExtFilter_AddEmailsForRefused = New System.Windows.Forms.TextBox()
        Me.Label288 = New System.Windows.Forms.Label()
        Me.txbEmailExtFilter_WhitelistFormats = New System.Windows.Forms.TextBox()
        Me.txbEmailExtFilter_AllowedFormats = New System.Windows.Forms.TextBox()
        Me.Label138 = New System.Windows.Forms.Label()
        Me.Label295 = New System.Windows.Forms.Label()
        Me.txbEmailExtFilter_MinNoAttachments = New System.Windows.Forms.TextBox()
        Me.Label297 = New System.Windows.Forms.Label()
        Me.Label296 = New System.Windows.Forms.Label()
        Me.txbEmailExtFilter_MaxNoAttachments = New System.Windows.Forms.TextBox()
        Me.RefreshAndCheckConfigurationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SendTestEmailToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TabControl9 = New System.Windows.Forms.TabControl()
        Me.TabPage30 = New System.Windows.Forms.TabPage()
        Me.TabPage31 = New System.Windows.Forms.TabPage()
        Me.txbGetEmailsInProcessO365OAuthToken = New System.Windows.Forms.TextBox()
        Me.Label298 = New System.Windows.Forms.Label()
        Me.btnGetEmailsInProcessO365OAuthSignOut = New System.Windows.Forms.Button()
        Me.btnGetEmailsInProcessO365OAuthConnect = New System.Windows.Forms.Button()
        Me.txbGetEmailsInProcessO365OAuthClientId = New System.Windows.Forms.TextBox()
        Me.Label130 = New System.Windows.Forms.Label()
        Me.txbEmailExtFilter_SendBackInCaseProblematicSender = New System.Windows.Forms.TextBox()
        Me.Label300 = New System.Windows.Forms.Label()
        Me.txbEmailExtFilter_ListOfProblematicSenders = New System.Windows.Forms.TextBox()
        Me.Label299 = New System.Windows.Forms.Label()
        Me.ddlDocStoreAkte = New System.Windows.Forms.ComboBox()
        Me.Label302 = New System.Windows.Forms.Label()
        Me.ddlDocStoreDataset = New System.Windows.Forms.ComboBox()
        Me.ddlDocStoreObject = New System.Windows.Forms.ComboBox()
        Me.Label301 = New System.Windows.Forms.Label()
        Me.chbEmailSplitAttachment = New System.Windows.Forms.CheckBox()
        Me.TabPage32 = New System.Windows.Forms.TabPage()
        Me.txbEGeckoOrganisationunit = New System.Windows.Forms.TextBox()
        Me.Label303 = New System.Windows.Forms.Label()
        Me.chbEGeckoStoreInEGecko = New System.Windows.Forms.CheckBox()
        Me.txbEGeckoUri = New System.Windows.Forms.TextBox()
        Me.Label305 = New System.Windows.Forms.Label()
        Me.txbEGeckoPassword = New System.Windows.Forms.TextBox()
        Me.Label306 = New System.Windows.Forms.Label()
        Me.txbEGeckoUsername = New System.Windows.Forms.TextBox()
        Me.Label307 = New System.Windows.Forms.Label()
        Me.chbFillAllBarcodesInDocument = New System.Windows.Forms.CheckBox()
        Me.TabPage33 = New System.Windows.Forms.TabPage()
        Me.btnEfaliaTest = New System.Windows.Forms.Button()
        Me.txbEfaliaBanetteId = New System.Windows.Forms.TextBox()
        Me.Label304 = New System.Windows.Forms.Label()
        Me.chbEfaliaActive = New System.Windows.Forms.CheckBox()
        Me.txbEfaliaUri = New System.Windows.Forms.TextBox()
        Me.Label309 = New System.Windows.Forms.Label()
        Me.txbEfaliaPass = New System.Windows.Forms.TextBox()
        Me.Label310 = New System.Windows.Forms.Label()
        Me.txbEfaliaUser = New System.Windows.Forms.TextBox()
        Me.Label311 = New System.Windows.Forms.Label()
        Me.txbEfaliaGabaritId = New System.Windows.Forms.TextBox()
        Me.Label308 = New System.Windows.Forms.Label()
        Me.chbConvertXmlToPDF = New System.Windows.Forms.CheckBox()
        Me.tbpKI = New System.Windows.Forms.TabPage()
        Me.TabControl10 = New System.Windows.Forms.TabControl()
        Me.tbpKiGenerelleEinstellungen = New System.Windows.Forms.TabPage()
        Me.tbpKiPrompt = New System.Windows.Forms.TabPage()
        Me.tbpKiBatchSplit = New System.Windows.Forms.TabPage()
        Me.ddlChatGptKiModell = New System.Windows.Forms.ComboBox()
        Me.Label314 = New System.Windows.Forms.Label()
        Me.txbChatGptWordLimit = New System.Windows.Forms.TextBox()
        Me.Label313 = New System.Windows.Forms.Label()
        Me.txbChatGptTemperature = New System.Windows.Forms.TextBox()
        Me.Label312 = New System.Windows.Forms.Label()
        Me.chbChatGtpRecognizeDoctype = New System.Windows.Forms.CheckBox()
        Me.linkChatGPTPrvacy = New System.Windows.Forms.LinkLabel()
        Me.chbChatGptAcceptPrivacy = New System.Windows.Forms.CheckBox()
        Me.btnTestChatGPT = New System.Windows.Forms.Button()
        Me.txbChatGptPrompt = New System.Windows.Forms.TextBox()
        Me.Label318 = New System.Windows.Forms.Label()
        Me.Label322 = New System.Windows.Forms.Label()
        Me.chbAiBatchEnabled = New System.Windows.Forms.CheckBox()
        Me.txbAiBatchHoldVariables = New System.Windows.Forms.TextBox()
        Me.Label315 = New System.Windows.Forms.Label()
        Me.Label316 = New System.Windows.Forms.Label()
        Me.txbAiBatchAdditionalInfo = New System.Windows.Forms.TextBox()
        Me.btnAiBatchStoreFolder = New System.Windows.Forms.Button()
        Me.Label317 = New System.Windows.Forms.Label()
        Me.txbAiBatchStoreFolder = New System.Windows.Forms.TextBox()
        Me.chbEmailDownloadEmlMsg = New System.Windows.Forms.CheckBox()
        Me.TabControl11 = New System.Windows.Forms.TabControl()
        Me.tabEml = New System.Windows.Forms.TabPage()
        Me.tabAttachments = New System.Windows.Forms.TabPage()
        Me.Label319 = New System.Windows.Forms.Label()
        Me.lblAiCost = New System.Windows.Forms.Label()
        Me.lblAiBudget = New System.Windows.Forms.Label()
        Me.Label320 = New System.Windows.Forms.Label()
        Me.tbpKiDocumentSplitting = New System.Windows.Forms.TabPage()
        Me.chbAiBatchSplit = New System.Windows.Forms.CheckBox()
        Me.Label321 = New System.Windows.Forms.Label()
        Me.ddlChatGptKIAufgabe = New System.Windows.Forms.ComboBox()
        Me.Label323 = New System.Windows.Forms.Label()
        Me.ddlGetEmailsInProcessSelectedImapFolder = New System.Windows.Forms.ComboBox()
        Me.Label324 = New System.Windows.Forms.Label()
        Me.btnCloudSharePointTestConnection = New System.Windows.Forms.Button()
        Me.txbCloudSharePointTenantID = New System.Windows.Forms.TextBox()
        Me.Label325 = New System.Windows.Forms.Label()
        Me.txbGetEmailsInProcessFrom = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessTo = New System.Windows.Forms.TextBox()
        Me.rdbGetEmailsInProcessNoEmailServerIMAP = New System.Windows.Forms.RadioButton()
        Me.rdbGetEmailsInProcessUseIMAP = New System.Windows.Forms.RadioButton()
        Me.txbGetEmailsInProcessIMAPServer = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessIMAPPort = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessIMAPUsername = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessIMAPPassword = New System.Windows.Forms.TextBox()
        Me.rdbGetEmailsInProcessUseOAUTH2 = New System.Windows.Forms.RadioButton()
        Me.txbGetEmailsInProcessOAUTH2ClientID = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessOAUTH2ClientSecret = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessOAUTH2TenantID = New System.Windows.Forms.TextBox()
        Me.rdbGetEmailsInProcessNoEmailServerPOP3 = New System.Windows.Forms.RadioButton()
        Me.rdbGetEmailsInProcessUsePOP3 = New System.Windows.Forms.RadioButton()
        Me.txbGetEmailsInProcessPOP3Server = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessPOP3Port = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessPOP3Username = New System.Windows.Forms.TextBox()
        Me.txbGetEmailsInProcessPOP3Password = New System.Windows.Forms.TextBox()
        Me.txbOpenApiKey = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        Me.SplitContainerMain.Name = "SplitContainerMain"
        Me.tvwFolder.Name = "tvwFolder"
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        Me.BeendenToolStripMenuItem.Name = "BeendenToolStripMenuItem"
        Me.txbRootfolder.Name = "txbRootfolder"
        Me.Label1.Name = "Label1"
        Me.btnRootFolder.Name = "btnRootFolder"
        Me.chbWatchSubfolder.Name = "chbWatchSubfolder"
        Me.lblSubfolderTreeviewDescription.Name = "lblSubfolderTreeviewDescription"
        Me.pnlConfiguations.Name = "pnlConfiguations"
        Me.tabFolderconfig.Name = "tabFolderconfig"
        Me.tbpEingabe.Name = "tbpEingabe"
        Me.tbpProzess.Name = "tbpProzess"
        Me.tbpAusgabe.Name = "tbpAusgabe"
        Me.Label4.Name = "Label4"
        Me.btnSpeichernSubFolder.Name = "btnSpeichernSubFolder"
        Me.txbLastFoundConfigFile.Name = "txbLastFoundConfigFile"
        Me.imgDeleteConfig.Name = "imgDeleteConfig"
        Me.imgConfig.Name = "imgConfig"
        Me.imgNoConfig.Name = "imgNoConfig"
        Me.lblNoConfig.Name = "lblNoConfig"
        Me.lblConfig.Name = "lblConfig"
        Me.lblProzess.Name = "lblProzess"
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox1.Name = "PictureBox1"
        Me.pnlPDFSettings.Name = "pnlPDFSettings"
        Me.Label30.Name = "Label30"
        Me.pnlOCR.Name = "pnlOCR"
        Me.Label6.Name = "Label6"
        Me.Label37.Name = "Label37"
        Me.pnlBarcode.Name = "pnlBarcode"
        Me.chbDeleteBarcodepage.Name = "chbDeleteBarcodepage"
        Me.lblBarcodesplit2.Name = "lblBarcodesplit2"
        Me.ddlBarcodetypTrennen.Name = "ddlBarcodetypTrennen"
        Me.lblBarcodesplit1.Name = "lblBarcodesplit1"
        Me.txbBarcodeSplitValue.Name = "txbBarcodeSplitValue"
        Me.chbBarcodeSplit.Name = "chbBarcodeSplit"
        Me.Label33.Name = "Label33"
        Me.pnlStamps.Name = "pnlStamps"
        Me.Label32.Name = "Label32"
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox6.Name = "PictureBox6"
        Me.VersionsinfoToolStripMenuItem.Name = "VersionsinfoToolStripMenuItem"
        Me.Label44.Name = "Label44"
        Me.Label43.Name = "Label43"
        Me.PictureBox8.Name = "PictureBox8"
        Me.pnlOtherSettings.Name = "pnlOtherSettings"
        Me.lblFixedPageSplittingValue.Name = "lblFixedPageSplittingValue"
        Me.txbFixedPageSplittingValue.Name = "txbFixedPageSplittingValue"
        Me.Label47.Name = "Label47"
        Me.chbFixedPageSplitting.Name = "chbFixedPageSplitting"
        Me.Label48.Name = "Label48"
        Me.lblFixedPageSplitActive.Name = "lblFixedPageSplitActive"
        Me.lblBarcodeSplitActive.Name = "lblBarcodeSplitActive"
        Me.Label41.Name = "Label41"
        Me.Label40.Name = "Label40"
        Me.txbBlankPageConfidence.Name = "txbBlankPageConfidence"
        Me.chbDeleteBlankPages.Name = "chbDeleteBlankPages"
        Me.pnlAusgabeFilesystem.Name = "pnlAusgabeFilesystem"
        Me.Label45.Name = "Label45"
        Me.ddlOutputFormat.Name = "ddlOutputFormat"
        Me.ddlFileNameVariables.Name = "ddlFileNameVariables"
        Me.txbFinalFileName.Name = "txbFinalFileName"
        Me.txbFinalStorePath.Name = "txbFinalStorePath"
        Me.ddlStorePathVariables.Name = "ddlStorePathVariables"
        Me.Label38.Name = "Label38"
        Me.Label36.Name = "Label36"
        Me.Label35.Name = "Label35"
        Me.pnlScan2Home.Name = "pnlScan2Home"
        Me.PictureBox9.Name = "PictureBox9"
        Me.Label51.Name = "Label51"
        Me.lblLDAPExample.Name = "lblLDAPExample"
        Me.lblLDAPRoot.Name = "lblLDAPRoot"
        Me.txbLDAProot.Name = "txbLDAProot"
        Me.chbLDAPActiv.Name = "chbLDAPActiv"
        Me.Label52.Name = "Label52"
        Me.lblLDAPSearchvalueExample.Name = "lblLDAPSearchvalueExample"
        Me.lblLDAPSearchvalue.Name = "lblLDAPSearchvalue"
        Me.txbLDAPSearchvalue.Name = "txbLDAPSearchvalue"
        Me.chbErweiterteLDAPEinstellungen.Name = "chbErweiterteLDAPEinstellungen"
        Me.lblAddBarcode6.Name = "lblAddBarcode6"
        Me.txbAddBarcodeTopLeft.Name = "txbAddBarcodeTopLeft"
        Me.txbAddBarcodeTop.Name = "txbAddBarcodeTop"
        Me.ddlAddBarcodeVariables.Name = "ddlAddBarcodeVariables"
        Me.txbAddBarcodeValue.Name = "txbAddBarcodeValue"
        Me.txbAddBarcodeFaktor.Name = "txbAddBarcodeFaktor"
        Me.lblAddBarcode1.Name = "lblAddBarcode1"
        Me.ddlAddBarcodeBarcodeType.Name = "ddlAddBarcodeBarcodeType"
        Me.chbAddBarcode.Name = "chbAddBarcode"
        Me.lblBarcodeDateiname.Name = "lblBarcodeDateiname"
        Me.ddlBC1Typ.Name = "ddlBC1Typ"
        Me.chbBC1.Name = "chbBC1"
        Me.lblDemotage.Name = "lblDemotage"
        Me.balken5.Name = "balken5"
        Me.balken4.Name = "balken4"
        Me.balken3.Name = "balken3"
        Me.balken8.Name = "balken8"
        Me.balken2.Name = "balken2"
        Me.balken1.Name = "balken1"
        Me.balken6.Name = "balken6"
        Me.balken9.Name = "balken9"
        Me.lblBarcodesplit3.Name = "lblBarcodesplit3"
        Me.ddlBarcodereadSensitivity.Name = "ddlBarcodereadSensitivity"
        Me.balken10.Name = "balken10"
        Me.PictureBox10.Name = "PictureBox10"
        Me.pnlSAP.Name = "pnlSAP"
        Me.chbSAPExport.Name = "chbSAPExport"
        Me.pnlMetadaten.Name = "pnlMetadaten"
        Me.chbMetafileStorePathLikeFile.Name = "chbMetafileStorePathLikeFile"
        Me.txbMetafileStorePath.Name = "txbMetafileStorePath"
        Me.llbExampleTXT.Name = "llbExampleTXT"
        Me.llbExampleXML.Name = "llbExampleXML"
        Me.txbMetafileNameExtension.Name = "txbMetafileNameExtension"
        Me.llbMetadatei1.Name = "llbMetadatei1"
        Me.ddlMetaFileTextVariables.Name = "ddlMetaFileTextVariables"
        Me.txbMetafileText.Name = "txbMetafileText"
        Me.chbCreateMetafile.Name = "chbCreateMetafile"
        Me.balken11.Name = "balken11"
        Me.PictureBox11.Name = "PictureBox11"
        Me.txbScanlogPfad.Name = "txbScanlogPfad"
        Me.llbScanlog1.Name = "llbScanlog1"
        Me.ddlScanlogVariables.Name = "ddlScanlogVariables"
        Me.chbScanlog.Name = "chbScanlog"
        Me.txbScanlogVariables.Name = "txbScanlogVariables"
        Me.btnBackupSelectPath.Name = "btnBackupSelectPath"
        Me.txbBackup.Name = "txbBackup"
        Me.lblBackup1.Name = "lblBackup1"
        Me.chbBackup.Name = "chbBackup"
        Me.lblBackup2.Name = "lblBackup2"
        Me.btnScanlog.Name = "btnScanlog"
        Me.txbScanlogFilename.Name = "txbScanlogFilename"
        Me.llbScanlog2.Name = "llbScanlog2"
        Me.lblScanlog3.Name = "lblScanlog3"
        Me.Label8.Name = "Label8"
        Me.lblMainCounterDigitsExample.Name = "lblMainCounterDigitsExample"
        Me.lblFolderCounterDigitsExample.Name = "lblFolderCounterDigitsExample"
        Me.Label54.Name = "Label54"
        Me.Label53.Name = "Label53"
        Me.Label50.Name = "Label50"
        Me.Label49.Name = "Label49"
        Me.txbTotalpageCounterDigits.Name = "txbTotalpageCounterDigits"
        Me.Label39.Name = "Label39"
        Me.txbMainCounterDigits.Name = "txbMainCounterDigits"
        Me.Label24.Name = "Label24"
        Me.txbFolderCounterDigits.Name = "txbFolderCounterDigits"
        Me.Label22.Name = "Label22"
        Me.btnSetFolderCounterValue.Name = "btnSetFolderCounterValue"
        Me.HilfeToolStripMenuItem.Name = "HilfeToolStripMenuItem"
        Me.IchHabeEineFrageRufenSieMichZurückToolStripMenuItem.Name = "IchHabeEineFrageRufenSieMichZurückToolStripMenuItem"
        Me.RemotesupporttoolStartenToolStripMenuItem.Name = "RemotesupporttoolStartenToolStripMenuItem"
        Me.ddlMetaFileStoreVariables.Name = "ddlMetaFileStoreVariables"
        Me.txbBC7Value.Name = "txbBC7Value"
        Me.ddlBC7Typ.Name = "ddlBC7Typ"
        Me.chbBC7.Name = "chbBC7"
        Me.txbBC6Value.Name = "txbBC6Value"
        Me.ddlBC6Typ.Name = "ddlBC6Typ"
        Me.chbBC6.Name = "chbBC6"
        Me.txbBC5Value.Name = "txbBC5Value"
        Me.ddlBC5Typ.Name = "ddlBC5Typ"
        Me.chbBC5.Name = "chbBC5"
        Me.txbBC4Value.Name = "txbBC4Value"
        Me.ddlBC4Typ.Name = "ddlBC4Typ"
        Me.chbBC4.Name = "chbBC4"
        Me.txbBC3Value.Name = "txbBC3Value"
        Me.ddlBC3Typ.Name = "ddlBC3Typ"
        Me.chbBC3.Name = "chbBC3"
        Me.txbBC2Value.Name = "txbBC2Value"
        Me.ddlBC2Typ.Name = "ddlBC2Typ"
        Me.chbBC2.Name = "chbBC2"
        Me.Label67.Name = "Label67"
        Me.txbBC1Value.Name = "txbBC1Value"
        Me.Label66.Name = "Label66"
        Me.Label80.Name = "Label80"
        Me.Label79.Name = "Label79"
        Me.Label78.Name = "Label78"
        Me.Label77.Name = "Label77"
        Me.Label76.Name = "Label76"
        Me.Label75.Name = "Label75"
        Me.Label74.Name = "Label74"
        Me.Label73.Name = "Label73"
        Me.Label72.Name = "Label72"
        Me.Label71.Name = "Label71"
        Me.Label70.Name = "Label70"
        Me.Label69.Name = "Label69"
        Me.Label68.Name = "Label68"
        Me.Label85.Name = "Label85"
        Me.pnlEmail.Name = "pnlEmail"
        Me.Label81.Name = "Label81"
        Me.txbEmailCC.Name = "txbEmailCC"
        Me.Label82.Name = "Label82"
        Me.txbEmailAn.Name = "txbEmailAn"
        Me.Label83.Name = "Label83"
        Me.ddlVariablesEmailBetreff.Name = "ddlVariablesEmailBetreff"
        Me.chbEmail.Name = "chbEmail"
        Me.txbEmailVon.Name = "txbEmailVon"
        Me.chbEmailAttachment.Name = "chbEmailAttachment"
        Me.llbEmailExample.Name = "llbEmailExample"
        Me.ddlVariablesEmailBody.Name = "ddlVariablesEmailBody"
        Me.txbEmailBody.Name = "txbEmailBody"
        Me.Balken13.Name = "Balken13"
        Me.PictureBox13.Name = "PictureBox13"
        Me.txbEmailBetreff.Name = "txbEmailBetreff"
        Me.Label89.Name = "Label89"
        Me.txbEmailBCC.Name = "txbEmailBCC"
        Me.Label88.Name = "Label88"
        Me.Label87.Name = "Label87"
        Me.Label86.Name = "Label86"
        Me.ddlVariablesEmailVon.Name = "ddlVariablesEmailVon"
        Me.ddlVariablesEmailAn.Name = "ddlVariablesEmailAn"
        Me.ddlVariablesEmailCC.Name = "ddlVariablesEmailCC"
        Me.ddlVariablesEmailBCC.Name = "ddlVariablesEmailBCC"
        Me.GenerelleEinstellungenToolStripMenuItem.Name = "GenerelleEinstellungenToolStripMenuItem"
        Me.SMTPServerToolStripMenuItem.Name = "SMTPServerToolStripMenuItem"
        Me.pnlPrint.Name = "pnlPrint"
        Me.chbPrintDuplex.Name = "chbPrintDuplex"
        Me.chbPrintColor.Name = "chbPrintColor"
        Me.ddlPrinter.Name = "ddlPrinter"
        Me.Label90.Name = "Label90"
        Me.Label91.Name = "Label91"
        Me.Label92.Name = "Label92"
        Me.Label93.Name = "Label93"
        Me.Label94.Name = "Label94"
        Me.chbPrint.Name = "chbPrint"
        Me.txbPrintCopies.Name = "txbPrintCopies"
        Me.balken12.Name = "balken12"
        Me.PictureBox14.Name = "PictureBox14"
        Me.Label84.Name = "Label84"
        Me.ddlPrintDuplexAusrichtung.Name = "ddlPrintDuplexAusrichtung"
        Me.chbPrintAllPages.Name = "chbPrintAllPages"
        Me.Label97.Name = "Label97"
        Me.Label96.Name = "Label96"
        Me.txbPrintToPage.Name = "txbPrintToPage"
        Me.Label95.Name = "Label95"
        Me.txbPrintFromPage.Name = "txbPrintFromPage"
        Me.Label118.Name = "Label118"
        Me.Label117.Name = "Label117"
        Me.Label116.Name = "Label116"
        Me.Label115.Name = "Label115"
        Me.Label113.Name = "Label113"
        Me.Label112.Name = "Label112"
        Me.Label103.Name = "Label103"
        Me.Label100.Name = "Label100"
        Me.Label46.Name = "Label46"
        Me.Label42.Name = "Label42"
        Me.Label102.Name = "Label102"
        Me.chbBC7Hold.Name = "chbBC7Hold"
        Me.chbBC6Hold.Name = "chbBC6Hold"
        Me.chbBC5Hold.Name = "chbBC5Hold"
        Me.chbBC4Hold.Name = "chbBC4Hold"
        Me.chbBC3Hold.Name = "chbBC3Hold"
        Me.chbBC2Hold.Name = "chbBC2Hold"
        Me.Label124.Name = "Label124"
        Me.chbBC1Hold.Name = "chbBC1Hold"
        Me.ddlPrintCopies.Name = "ddlPrintCopies"
        Me.RegistrierungToolStripMenuItem.Name = "RegistrierungToolStripMenuItem"
        Me.chbPrintAutorotate.Name = "chbPrintAutorotate"
        Me.Label126.Name = "Label126"
        Me.ddlPrinter5.Name = "ddlPrinter5"
        Me.ddlPrinter4.Name = "ddlPrinter4"
        Me.ddlPrinter3.Name = "ddlPrinter3"
        Me.ddlPrinter2.Name = "ddlPrinter2"
        Me.chbMorePrinters.Name = "chbMorePrinters"
        Me.rdbFileExistInsertBeforeFirst.Name = "rdbFileExistInsertBeforeFirst"
        Me.rdbFileExistInsertAfterLast.Name = "rdbFileExistInsertAfterLast"
        Me.rdbFileExistCreateNewFile.Name = "rdbFileExistCreateNewFile"
        Me.rdbFileExistOverwrite.Name = "rdbFileExistOverwrite"
        Me.Label127.Name = "Label127"
        Me.chbPageCountFinalPDF.Name = "chbPageCountFinalPDF"
        Me.DocumentTesterToolStripMenuItem.Name = "DocumentTesterToolStripMenuItem"
        Me.lblAddBarcode5.Name = "lblAddBarcode5"
        Me.lblAddBarcode4.Name = "lblAddBarcode4"
        Me.lblAddBarcode3.Name = "lblAddBarcode3"
        Me.lblAddBarcode2.Name = "lblAddBarcode2"
        Me.btnSetChosenFolderStorePath.Name = "btnSetChosenFolderStorePath"
        Me.lblAttentionOutputFormat.Name = "lblAttentionOutputFormat"
        Me.btnStoreFileSecondLocation.Name = "btnStoreFileSecondLocation"
        Me.txbStoreFileSecondLocation.Name = "txbStoreFileSecondLocation"
        Me.Label128.Name = "Label128"
        Me.btnDeleteStoreSecondFile.Name = "btnDeleteStoreSecondFile"
        Me.balken16.Name = "balken16"
        Me.PictureBox16.Name = "PictureBox16"
        Me.pnlInputFolder.Name = "pnlInputFolder"
        Me.Label119.Name = "Label119"
        Me.pnlInputMail.Name = "pnlInputMail"
        Me.balken17.Name = "balken17"
        Me.PictureBox17.Name = "PictureBox17"
        Me.BarcodepageGeneratorToolStripMenuItem.Name = "BarcodepageGeneratorToolStripMenuItem"
        Me.chbOcrActive.Name = "chbOcrActive"
        Me.chbDeleteProcessedFileAfterPrint.Name = "chbDeleteProcessedFileAfterPrint"
        Me.chbDeleteProcessedFileAfterMail.Name = "chbDeleteProcessedFileAfterMail"
        Me.chbDeleteEmptyPageIf1Page.Name = "chbDeleteEmptyPageIf1Page"
        Me.TabControl1.Name = "TabControl1"
        Me.TabPage1.Name = "TabPage1"
        Me.ddlStampVariables.Name = "ddlStampVariables"
        Me.Label21.Name = "Label21"
        Me.Label20.Name = "Label20"
        Me.Label19.Name = "Label19"
        Me.Label18.Name = "Label18"
        Me.Label17.Name = "Label17"
        Me.Label16.Name = "Label16"
        Me.Label15.Name = "Label15"
        Me.Label14.Name = "Label14"
        Me.Label13.Name = "Label13"
        Me.Label12.Name = "Label12"
        Me.Label11.Name = "Label11"
        Me.Label10.Name = "Label10"
        Me.Label9.Name = "Label9"
        Me.txbTextfieldHigh.Name = "txbTextfieldHigh"
        Me.txbTextfieldWidth.Name = "txbTextfieldWidth"
        Me.txbTextfieldDistanceLeft.Name = "txbTextfieldDistanceLeft"
        Me.txbTextfieldDistanceBottom.Name = "txbTextfieldDistanceBottom"
        Me.txbTextfieldBackgroundColor.Name = "txbTextfieldBackgroundColor"
        Me.txbTextfieldBorderColor.Name = "txbTextfieldBorderColor"
        Me.txbTextfieldFontColor.Name = "txbTextfieldFontColor"
        Me.txbTextfieldFontsize.Name = "txbTextfieldFontsize"
        Me.txbTextfieldText.Name = "txbTextfieldText"
        Me.txbTextfieldName.Name = "txbTextfieldName"
        Me.chbAddTextfield.Name = "chbAddTextfield"
        Me.TabPage2.Name = "TabPage2"
        Me.chbFillIdentstempel.Name = "chbFillIdentstempel"
        Me.Label23.Name = "Label23"
        Me.Label25.Name = "Label25"
        Me.Label26.Name = "Label26"
        Me.Label27.Name = "Label27"
        Me.Label28.Name = "Label28"
        Me.Label31.Name = "Label31"
        Me.txbIdentstempelRadius.Name = "txbIdentstempelRadius"
        Me.txbIdentstempelDistanceLeft.Name = "txbIdentstempelDistanceLeft"
        Me.txbIdentstempelDistnaceBottom.Name = "txbIdentstempelDistnaceBottom"
        Me.txbIdentstempelLineColor.Name = "txbIdentstempelLineColor"
        Me.chbAddIdenstempel.Name = "chbAddIdenstempel"
        Me.TabPage3.Name = "TabPage3"
        Me.chbPageNumberingMax.Name = "chbPageNumberingMax"
        Me.Label144.Name = "Label144"
        Me.txbPageNumberingPost.Name = "txbPageNumberingPost"
        Me.Label139.Name = "Label139"
        Me.txbPageNumberingPre.Name = "txbPageNumberingPre"
        Me.Label140.Name = "Label140"
        Me.Label141.Name = "Label141"
        Me.Label142.Name = "Label142"
        Me.Label143.Name = "Label143"
        Me.txbPageNumberingDistanceLeft.Name = "txbPageNumberingDistanceLeft"
        Me.txbPageNumberingDistanceBottom.Name = "txbPageNumberingDistanceBottom"
        Me.txbPageNumberingSize.Name = "txbPageNumberingSize"
        Me.chbPageNumbering.Name = "chbPageNumbering"
        Me.TabPage4.Name = "TabPage4"
        Me.Label150.Name = "Label150"
        Me.Label149.Name = "Label149"
        Me.txbImageStampFaktor.Name = "txbImageStampFaktor"
        Me.Button1.Name = "Button1"
        Me.Label145.Name = "Label145"
        Me.Label146.Name = "Label146"
        Me.Label147.Name = "Label147"
        Me.Label148.Name = "Label148"
        Me.txbImageStampDistanceLeft.Name = "txbImageStampDistanceLeft"
        Me.txbImageStampDistanceBottom.Name = "txbImageStampDistanceBottom"
        Me.txbImageStampFile.Name = "txbImageStampFile"
        Me.chbImageStamp.Name = "chbImageStamp"
        Me.chbAddImageStampEveryPage.Name = "chbAddImageStampEveryPage"
        Me.lblEnt1.Name = "lblEnt1"
        Me.Label155.Name = "Label155"
        Me.Label154.Name = "Label154"
        Me.txbMultiThreadsStartPages.Name = "txbMultiThreadsStartPages"
        Me.Label153.Name = "Label153"
        Me.Label152.Name = "Label152"
        Me.Label151.Name = "Label151"
        Me.ddlMaxThreads.Name = "ddlMaxThreads"
        Me.chbBCOrdering.Name = "chbBCOrdering"
        Me.TabControl2.Name = "TabControl2"
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage8.Name = "TabPage8"
        Me.Label159.Name = "Label159"
        Me.txbOCRZone7RegExGroup.Name = "txbOCRZone7RegExGroup"
        Me.txbOCRZone7RegEx.Name = "txbOCRZone7RegEx"
        Me.ddlOCRZone7Language.Name = "ddlOCRZone7Language"
        Me.txbOCRZone7Coordinates.Name = "txbOCRZone7Coordinates"
        Me.btnOCRZone7.Name = "btnOCRZone7"
        Me.chbOCRZone7.Name = "chbOCRZone7"
        Me.txbOCRZone6RegExGroup.Name = "txbOCRZone6RegExGroup"
        Me.txbOCRZone6RegEx.Name = "txbOCRZone6RegEx"
        Me.ddlOCRZone6Language.Name = "ddlOCRZone6Language"
        Me.txbOCRZone6Coordinates.Name = "txbOCRZone6Coordinates"
        Me.btnOCRZone6.Name = "btnOCRZone6"
        Me.chbOCRZone6.Name = "chbOCRZone6"
        Me.txbOCRZone5RegExGroup.Name = "txbOCRZone5RegExGroup"
        Me.txbOCRZone5RegEx.Name = "txbOCRZone5RegEx"
        Me.ddlOCRZone5Language.Name = "ddlOCRZone5Language"
        Me.txbOCRZone5Coordinates.Name = "txbOCRZone5Coordinates"
        Me.btnOCRZone5.Name = "btnOCRZone5"
        Me.chbOCRZone5.Name = "chbOCRZone5"
        Me.txbOCRZone4RegExGroup.Name = "txbOCRZone4RegExGroup"
        Me.txbOCRZone4RegEx.Name = "txbOCRZone4RegEx"
        Me.ddlOCRZone4Language.Name = "ddlOCRZone4Language"
        Me.txbOCRZone4Coordinates.Name = "txbOCRZone4Coordinates"
        Me.btnOCRZone4.Name = "btnOCRZone4"
        Me.chbOCRZone4.Name = "chbOCRZone4"
        Me.txbOCRZone3RegExGroup.Name = "txbOCRZone3RegExGroup"
        Me.txbOCRZone3RegEx.Name = "txbOCRZone3RegEx"
        Me.ddlOCRZone3Language.Name = "ddlOCRZone3Language"
        Me.txbOCRZone3Coordinates.Name = "txbOCRZone3Coordinates"
        Me.btnOCRZone3.Name = "btnOCRZone3"
        Me.chbOCRZone3.Name = "chbOCRZone3"
        Me.txbOCRZone2RegExGroup.Name = "txbOCRZone2RegExGroup"
        Me.txbOCRZone2RegEx.Name = "txbOCRZone2RegEx"
        Me.ddlOCRZone2Language.Name = "ddlOCRZone2Language"
        Me.txbOCRZone2Coordinates.Name = "txbOCRZone2Coordinates"
        Me.btnOCRZone2.Name = "btnOCRZone2"
        Me.chbOCRZone2.Name = "chbOCRZone2"
        Me.Label163.Name = "Label163"
        Me.Label162.Name = "Label162"
        Me.Label161.Name = "Label161"
        Me.txbOCRZone1RegExGroup.Name = "txbOCRZone1RegExGroup"
        Me.txbOCRZone1RegEx.Name = "txbOCRZone1RegEx"
        Me.ddlOCRZone1Language.Name = "ddlOCRZone1Language"
        Me.txbOCRZone1Coordinates.Name = "txbOCRZone1Coordinates"
        Me.btnOCRZone1.Name = "btnOCRZone1"
        Me.Label160.Name = "Label160"
        Me.chbOCRZone1.Name = "chbOCRZone1"
        Me.btnOCRZoneShowZones.Name = "btnOCRZoneShowZones"
        Me.PictureBox15.Name = "PictureBox15"
        Me.llbRegexDocu.Name = "llbRegexDocu"
        Me.Label122.Name = "Label122"
        Me.llbRegexTester.Name = "llbRegexTester"
        Me.txbRegexPattern7.Name = "txbRegexPattern7"
        Me.txbRegexPattern6.Name = "txbRegexPattern6"
        Me.txbRegexPattern5.Name = "txbRegexPattern5"
        Me.txbRegexPattern4.Name = "txbRegexPattern4"
        Me.txbRegexPattern3.Name = "txbRegexPattern3"
        Me.txbRegexPattern2.Name = "txbRegexPattern2"
        Me.txbRegexPattern1.Name = "txbRegexPattern1"
        Me.lbl7.Name = "lbl7"
        Me.lbl6.Name = "lbl6"
        Me.lbl5.Name = "lbl5"
        Me.lbl4.Name = "lbl4"
        Me.lbl3.Name = "lbl3"
        Me.lbl2.Name = "lbl2"
        Me.Label104.Name = "Label104"
        Me.Label105.Name = "Label105"
        Me.Label106.Name = "Label106"
        Me.Label107.Name = "Label107"
        Me.Label108.Name = "Label108"
        Me.Label109.Name = "Label109"
        Me.Label110.Name = "Label110"
        Me.txbRegexGroup7.Name = "txbRegexGroup7"
        Me.chbRegex7.Name = "chbRegex7"
        Me.txbRegexGroup6.Name = "txbRegexGroup6"
        Me.chbRegex6.Name = "chbRegex6"
        Me.txbRegexGroup5.Name = "txbRegexGroup5"
        Me.chbRegex5.Name = "chbRegex5"
        Me.txbRegexGroup4.Name = "txbRegexGroup4"
        Me.chbRegex4.Name = "chbRegex4"
        Me.txbRegexGroup3.Name = "txbRegexGroup3"
        Me.chbRegex3.Name = "chbRegex3"
        Me.txbRegexGroup2.Name = "txbRegexGroup2"
        Me.chbRegex2.Name = "chbRegex2"
        Me.Label111.Name = "Label111"
        Me.txbRegexGroup1.Name = "txbRegexGroup1"
        Me.lbl1.Name = "lbl1"
        Me.Label114.Name = "Label114"
        Me.chbRegex1.Name = "chbRegex1"
        Me.balken18.Name = "balken18"
        Me.PictureBox12.Name = "PictureBox12"
        Me.pnlFax.Name = "pnlFax"
        Me.chBFaxEmailAfterFax.Name = "chBFaxEmailAfterFax"
        Me.Label171.Name = "Label171"
        Me.chbFaxLPRinstalled.Name = "chbFaxLPRinstalled"
        Me.ddlFaxNumber.Name = "ddlFaxNumber"
        Me.ddlFaxEmailTo.Name = "ddlFaxEmailTo"
        Me.Label166.Name = "Label166"
        Me.Label167.Name = "Label167"
        Me.Label168.Name = "Label168"
        Me.Label170.Name = "Label170"
        Me.chbFaxSendFax.Name = "chbFaxSendFax"
        Me.txbFaxIP.Name = "txbFaxIP"
        Me.Label98.Name = "Label98"
        Me.lblEnt3.Name = "lblEnt3"
        Me.chbAddTextfieldEveryPage.Name = "chbAddTextfieldEveryPage"
        Me.txbOCRZone7CharWhitelist.Name = "txbOCRZone7CharWhitelist"
        Me.txbOCRZone6CharWhitelist.Name = "txbOCRZone6CharWhitelist"
        Me.txbOCRZone5CharWhitelist.Name = "txbOCRZone5CharWhitelist"
        Me.txbOCRZone4CharWhitelist.Name = "txbOCRZone4CharWhitelist"
        Me.txbOCRZone3CharWhitelist.Name = "txbOCRZone3CharWhitelist"
        Me.txbOCRZone2CharWhitelist.Name = "txbOCRZone2CharWhitelist"
        Me.txbOCRZone1CharWhitelist.Name = "txbOCRZone1CharWhitelist"
        Me.btnAddUmlauts.Name = "btnAddUmlauts"
        Me.btnAddDigits.Name = "btnAddDigits"
        Me.btnSmallLetters.Name = "btnSmallLetters"
        Me.btnCapitalLetters.Name = "btnCapitalLetters"
        Me.txbCharWhitelist.Name = "txbCharWhitelist"
        Me.Label125.Name = "Label125"
        Me.ViewLogfileToolStripMenuItem.Name = "ViewLogfileToolStripMenuItem"
        Me.pnlESM.Name = "pnlESM"
        Me.ddlESMSciptFile.Name = "ddlESMSciptFile"
        Me.txbESMScript.Name = "txbESMScript"
        Me.rbtESMEnd.Name = "rbtESMEnd"
        Me.rbtESMBeforeStore.Name = "rbtESMBeforeStore"
        Me.rbtESMStart.Name = "rbtESMStart"
        Me.chbEnableESM.Name = "chbEnableESM"
        Me.balken19.Name = "balken19"
        Me.PictureBox19.Name = "PictureBox19"
        Me.ddlESMVariables.Name = "ddlESMVariables"
        Me.pnlPictureEnhancement.Name = "pnlPictureEnhancement"
        Me.chbPicBitonalRemoveIsolatedDots2x2.Name = "chbPicBitonalRemoveIsolatedDots2x2"
        Me.chbPicDespeckleMore.Name = "chbPicDespeckleMore"
        Me.chbPicDespeckle.Name = "chbPicDespeckle"
        Me.Label156.Name = "Label156"
        Me.Label173.Name = "Label173"
        Me.chbPicDelate8Directions.Name = "chbPicDelate8Directions"
        Me.chbPicDelate4Directions.Name = "chbPicDelate4Directions"
        Me.chbPictureEnhancement.Name = "chbPictureEnhancement"
        Me.Balken20.Name = "Balken20"
        Me.PictureBox20.Name = "PictureBox20"
        Me.chbPicRemoveHolePunch.Name = "chbPicRemoveHolePunch"
        Me.chbPicAutoDeskew.Name = "chbPicAutoDeskew"
        Me.chbPicFxBitonalErode8.Name = "chbPicFxBitonalErode8"
        Me.Label99.Name = "Label99"
        Me.chbPicRemoveLinesVertical.Name = "chbPicRemoveLinesVertical"
        Me.chbPicRemoveLinesHorizontal.Name = "chbPicRemoveLinesHorizontal"
        Me.chbPicRemoveBlueComponent.Name = "chbPicRemoveBlueComponent"
        Me.chbPicRemoveGreenComponent.Name = "chbPicRemoveGreenComponent"
        Me.chbPicRemoveRedComponent.Name = "chbPicRemoveRedComponent"
        Me.chbConvertToBW.Name = "chbConvertToBW"
        Me.txbPicBitonalTreshhold.Name = "txbPicBitonalTreshhold"
        Me.chbPicConvertTo8BppGrayScaleAdv.Name = "chbPicConvertTo8BppGrayScaleAdv"
        Me.Label165.Name = "Label165"
        Me.lblEnt4.Name = "lblEnt4"
        Me.lblExtractTextAsMetafilePageSeperator.Name = "lblExtractTextAsMetafilePageSeperator"
        Me.txbExtractTextAsMetafilePageSeperator.Name = "txbExtractTextAsMetafilePageSeperator"
        Me.chbExtractTextAsMetafile.Name = "chbExtractTextAsMetafile"
        Me.DeactivateSecurityForLoopsToolStripMenuItem.Name = "DeactivateSecurityForLoopsToolStripMenuItem"
        Me.DeleteLogfileDailyAt1amToolStripMenuItem.Name = "DeleteLogfileDailyAt1amToolStripMenuItem"
        Me.lblLDAPserver5.Name = "lblLDAPserver5"
        Me.txbLDAPserver5.Name = "txbLDAPserver5"
        Me.lblLDAPserver4.Name = "lblLDAPserver4"
        Me.txbLDAPserver4.Name = "txbLDAPserver4"
        Me.lblLDAPserver3.Name = "lblLDAPserver3"
        Me.txbLDAPserver3.Name = "txbLDAPserver3"
        Me.lblLDAPserver2.Name = "lblLDAPserver2"
        Me.txbLDAPserver2.Name = "txbLDAPserver2"
        Me.lblLDAPserver.Name = "lblLDAPserver"
        Me.txbLDAPserver.Name = "txbLDAPserver"
        Me.lblLDAPRoot5.Name = "lblLDAPRoot5"
        Me.txbLDAProot5.Name = "txbLDAProot5"
        Me.lblLDAPRoot4.Name = "lblLDAPRoot4"
        Me.txbLDAProot4.Name = "txbLDAProot4"
        Me.lblLDAPRoot3.Name = "lblLDAPRoot3"
        Me.txbLDAProot3.Name = "txbLDAProot3"
        Me.lblLDAPRoot2.Name = "lblLDAPRoot2"
        Me.txbLDAProot2.Name = "txbLDAProot2"
        Me.lblLDAPping.Name = "lblLDAPping"
        Me.CheckForUpdatesInternetConnectionRequiredToolStripMenuItem.Name = "CheckForUpdatesInternetConnectionRequiredToolStripMenuItem"
        Me.LoadBalancingToolStripMenuItem.Name = "LoadBalancingToolStripMenuItem"
        Me.ThisIsAMasterServerToolStripMenuItem.Name = "ThisIsAMasterServerToolStripMenuItem"
        Me.ThisIsASlaveServerToolStripMenuItem.Name = "ThisIsASlaveServerToolStripMenuItem"
        Me.pnlSlave.Name = "pnlSlave"
        Me.Label174.Name = "Label174"
        Me.Label175.Name = "Label175"
        Me.lblmaster.Name = "lblmaster"
        Me.TabControl3.Name = "TabControl3"
        Me.TabPage9.Name = "TabPage9"
        Me.chbFixedPageRotation.Name = "chbFixedPageRotation"
        Me.grpPDFSettings.Name = "grpPDFSettings"
        Me.txbPDFStichwoerter.Name = "txbPDFStichwoerter"
        Me.ddlPDFStichwoerterVariables.Name = "ddlPDFStichwoerterVariables"
        Me.txbPDFThema.Name = "txbPDFThema"
        Me.ddlPDFThemaVariables.Name = "ddlPDFThemaVariables"
        Me.txbPDFVerfasser.Name = "txbPDFVerfasser"
        Me.ddlPDFVerfasserVariables.Name = "ddlPDFVerfasserVariables"
        Me.txbPDFTitel.Name = "txbPDFTitel"
        Me.ddlPDFTitelVariables.Name = "ddlPDFTitelVariables"
        Me.Label58.Name = "Label58"
        Me.Label57.Name = "Label57"
        Me.Label56.Name = "Label56"
        Me.Label55.Name = "Label55"
        Me.ddlRotationDegrees.Name = "ddlRotationDegrees"
        Me.chbPdfRotation.Name = "chbPdfRotation"
        Me.Label7.Name = "Label7"
        Me.TabPage11.Name = "TabPage11"
        Me.chbdsDigitalSign.Name = "chbdsDigitalSign"
        Me.btnDigitalCertificate.Name = "btnDigitalCertificate"
        Me.DigitalCertificateExistsToolStripMenuItem.Name = "DigitalCertificateExistsToolStripMenuItem"
        Me.lblSignPDF.Name = "lblSignPDF"
        Me.txbChangeFileOwner.Name = "txbChangeFileOwner"
        Me.ddlChangeFileOwner.Name = "ddlChangeFileOwner"
        Me.chbChangeFileOwner.Name = "chbChangeFileOwner"
        Me.lblTotalpageCounterDigitsExample.Name = "lblTotalpageCounterDigitsExample"
        Me.TabControl4.Name = "TabControl4"
        Me.TabPage12.Name = "TabPage12"
        Me.Label178.Name = "Label178"
        Me.txbFolderResponseDelay.Name = "txbFolderResponseDelay"
        Me.Label172.Name = "Label172"
        Me.chbUpfrontToPDF.Name = "chbUpfrontToPDF"
        Me.Label121.Name = "Label121"
        Me.Label120.Name = "Label120"
        Me.txbFilterPath.Name = "txbFilterPath"
        Me.Label64.Name = "Label64"
        Me.Label65.Name = "Label65"
        Me.txbFilterFilename.Name = "txbFilterFilename"
        Me.Label62.Name = "Label62"
        Me.Label63.Name = "Label63"
        Me.Label61.Name = "Label61"
        Me.Label60.Name = "Label60"
        Me.txbFolderpriority.Name = "txbFolderpriority"
        Me.Label59.Name = "Label59"
        Me.txbfileFilterOCR.Name = "txbfileFilterOCR"
        Me.chbDeleteSource.Name = "chbDeleteSource"
        Me.Label3.Name = "Label3"
        Me.Label2.Name = "Label2"
        Me.TabPage13.Name = "TabPage13"
        Me.btnTestString.Name = "btnTestString"
        Me.txbReadStringRegEx.Name = "txbReadStringRegEx"
        Me.lblReadString.Name = "lblReadString"
        Me.rbtReadString.Name = "rbtReadString"
        Me.Label177.Name = "Label177"
        Me.btnPanelPlusTest.Name = "btnPanelPlusTest"
        Me.btnXstTest.Name = "btnXstTest"
        Me.btnXmlTest.Name = "btnXmlTest"
        Me.txbReadASCIIRegEx.Name = "txbReadASCIIRegEx"
        Me.lblReadASCIIRegEx.Name = "lblReadASCIIRegEx"
        Me.rbtReadNothing.Name = "rbtReadNothing"
        Me.rbtReadOtherXml.Name = "rbtReadOtherXml"
        Me.rbtReadKyoXml.Name = "rbtReadKyoXml"
        Me.rbtReadXeroxXst.Name = "rbtReadXeroxXst"
        Me.lblXeroxMeta.Name = "lblXeroxMeta"
        Me.TabPage14.Name = "TabPage14"
        Me.Label176.Name = "Label176"
        Me.chbPickLog.Name = "chbPickLog"
        Me.Label5.Name = "Label5"
        Me.ddlLoglevel.Name = "ddlLoglevel"
        Me.txbReadStringFileExtension.Name = "txbReadStringFileExtension"
        Me.lblReadStringFileExtension.Name = "lblReadStringFileExtension"
        Me.TabPage15.Name = "TabPage15"
        Me.ddlAddBarcodeStampVar.Name = "ddlAddBarcodeStampVar"
        Me.chbAddBarcodeStampEveryPage.Name = "chbAddBarcodeStampEveryPage"
        Me.Label180.Name = "Label180"
        Me.txbAddBarcodeStampFaktor.Name = "txbAddBarcodeStampFaktor"
        Me.Label181.Name = "Label181"
        Me.Label182.Name = "Label182"
        Me.Label183.Name = "Label183"
        Me.Label184.Name = "Label184"
        Me.txbAddBarcodeStampDistLeft.Name = "txbAddBarcodeStampDistLeft"
        Me.txbAddBarcodeStampDistTop.Name = "txbAddBarcodeStampDistTop"
        Me.txbAddBarcodeStampValue.Name = "txbAddBarcodeStampValue"
        Me.chbAddBarcodeStamp.Name = "chbAddBarcodeStamp"
        Me.lblServiceStatus.Name = "lblServiceStatus"
        Me.Label185.Name = "Label185"
        Me.txbEmailMaxAttachmentSize.Name = "txbEmailMaxAttachmentSize"
        Me.Label179.Name = "Label179"
        Me.chbEmailCheckAttachmentSize.Name = "chbEmailCheckAttachmentSize"
        Me.txbReplaceCharacterZone7.Name = "txbReplaceCharacterZone7"
        Me.chbDeleteBlanksZone7.Name = "chbDeleteBlanksZone7"
        Me.txbReplaceCharacterZone6.Name = "txbReplaceCharacterZone6"
        Me.chbDeleteBlanksZone6.Name = "chbDeleteBlanksZone6"
        Me.txbReplaceCharacterZone5.Name = "txbReplaceCharacterZone5"
        Me.chbDeleteBlanksZone5.Name = "chbDeleteBlanksZone5"
        Me.txbReplaceCharacterZone4.Name = "txbReplaceCharacterZone4"
        Me.chbDeleteBlanksZone4.Name = "chbDeleteBlanksZone4"
        Me.txbReplaceCharacterZone3.Name = "txbReplaceCharacterZone3"
        Me.chbDeleteBlanksZone3.Name = "chbDeleteBlanksZone3"
        Me.txbReplaceCharacterZone2.Name = "txbReplaceCharacterZone2"
        Me.chbDeleteBlanksZone2.Name = "chbDeleteBlanksZone2"
        Me.txbReplaceCharacterZone1.Name = "txbReplaceCharacterZone1"
        Me.chbDeleteBlanksZone1.Name = "chbDeleteBlanksZone1"
        Me.Label187.Name = "Label187"
        Me.Label186.Name = "Label186"
        Me.pnlDataExchanger.Name = "pnlDataExchanger"
        Me.Label224.Name = "Label224"
        Me.Balken21.Name = "Balken21"
        Me.PictureBox21.Name = "PictureBox21"
        Me.lstDataExchanger.Name = "lstDataExchanger"
        Me.pcbMetadataPlus.Name = "pcbMetadataPlus"
        Me.ddlNewDataExchangerCommand.Name = "ddlNewDataExchangerCommand"
        Me.ddlNewDataExchangerVariable.Name = "ddlNewDataExchangerVariable"
        Me.txbNewDataExchangerValue2.Name = "txbNewDataExchangerValue2"
        Me.txbNewDataExchangerValue1.Name = "txbNewDataExchangerValue1"
        Me.lblNewDataExchangerValue2.Name = "lblNewDataExchangerValue2"
        Me.lblNewDataExchangerValue1.Name = "lblNewDataExchangerValue1"
        Me.pcbMetadataMinus.Name = "pcbMetadataMinus"
        Me.PictureBox7.Name = "PictureBox7"
        Me.chbMakePDFA.Name = "chbMakePDFA"
        Me.ddlPDF_A_Standard.Name = "ddlPDF_A_Standard"
        Me.Label188.Name = "Label188"
        Me.txbBlankSpaceDetectorValue.Name = "txbBlankSpaceDetectorValue"
        Me.pnlCloud.Name = "pnlCloud"
        Me.chbCloudGoogleDriveActive.Name = "chbCloudGoogleDriveActive"
        Me.balken22.Name = "balken22"
        Me.PictureBox22.Name = "PictureBox22"
        Me.TabControl5.Name = "TabControl5"
        Me.TabPage16.Name = "TabPage16"
        Me.TabPage17.Name = "TabPage17"
        Me.Label190.Name = "Label190"
        Me.btnGDriveAuthorize.Name = "btnGDriveAuthorize"
        Me.ddlCloudGdriveVariablesFilename.Name = "ddlCloudGdriveVariablesFilename"
        Me.ddlCloudGdriveVariablesFoldername.Name = "ddlCloudGdriveVariablesFoldername"
        Me.txbCloudGDriveFilename.Name = "txbCloudGDriveFilename"
        Me.txbCloudGDriveFolder.Name = "txbCloudGDriveFolder"
        Me.Label191.Name = "Label191"
        Me.Label189.Name = "Label189"
        Me.chbCloudSharepointRenameIfExists.Name = "chbCloudSharepointRenameIfExists"
        Me.chbCloudSharepointOverwriteIfExists.Name = "chbCloudSharepointOverwriteIfExists"
        Me.txbCloudSharepointURI.Name = "txbCloudSharepointURI"
        Me.Label194.Name = "Label194"
        Me.Label195.Name = "Label195"
        Me.ddlCloudSharePointVariablesFilename.Name = "ddlCloudSharePointVariablesFilename"
        Me.ddlCloudSharePointVariablesFoldername.Name = "ddlCloudSharePointVariablesFoldername"
        Me.txbCloudSharepointFilename.Name = "txbCloudSharepointFilename"
        Me.txbCloudSharepointFoldername.Name = "txbCloudSharepointFoldername"
        Me.Label192.Name = "Label192"
        Me.Label193.Name = "Label193"
        Me.chbCloudSharepointActive.Name = "chbCloudSharepointActive"
        Me.txbCloudSharepointUserpassword.Name = "txbCloudSharepointUserpassword"
        Me.txbCloudSharepointUseremail.Name = "txbCloudSharepointUseremail"
        Me.Label196.Name = "Label196"
        Me.Label197.Name = "Label197"
        Me.TabPage18.Name = "TabPage18"
        Me.txbCloudDropboxAccessToken.Name = "txbCloudDropboxAccessToken"
        Me.DropboxAccessTokenLabel.Name = "DropboxAccessTokenLabel"
        Me.ddlCloudDropboxVariablesFilename.Name = "ddlCloudDropboxVariablesFilename"
        Me.ddlCloudDropboxVariablesFoldername.Name = "ddlCloudDropboxVariablesFoldername"
        Me.txbCloudDropboxFilename.Name = "txbCloudDropboxFilename"
        Me.txbCloudDropboxFoldername.Name = "txbCloudDropboxFoldername"
        Me.Label198.Name = "Label198"
        Me.Label199.Name = "Label199"
        Me.chbCloudDropboxEnabled.Name = "chbCloudDropboxEnabled"
        Me.chbCloudDropboxRenameIfExist.Name = "chbCloudDropboxRenameIfExist"
        Me.chbCloudDropboxOverwriteIfExists.Name = "chbCloudDropboxOverwriteIfExists"
        Me.chbAttachMetadataFileToPDF.Name = "chbAttachMetadataFileToPDF"
        Me.ddlCloudGdriveFolderBrowser.Name = "ddlCloudGdriveFolderBrowser"
        Me.Label200.Name = "Label200"
        Me.TabPage19.Name = "TabPage19"
        Me.ddlCloudFtpBasefolder.Name = "ddlCloudFtpBasefolder"
        Me.Label205.Name = "Label205"
        Me.txbCloudFtpPassword.Name = "txbCloudFtpPassword"
        Me.Label204.Name = "Label204"
        Me.chbCloudFtpRenameIfExist.Name = "chbCloudFtpRenameIfExist"
        Me.chbCloudFtpOverwriteIfExists.Name = "chbCloudFtpOverwriteIfExists"
        Me.txbCloudFtpUsername.Name = "txbCloudFtpUsername"
        Me.Label201.Name = "Label201"
        Me.ddlCloudFtpVariablesFilename.Name = "ddlCloudFtpVariablesFilename"
        Me.ddlCloudFtpVariablesFoldername.Name = "ddlCloudFtpVariablesFoldername"
        Me.txbCloudFtpFilename.Name = "txbCloudFtpFilename"
        Me.txbCloudFtpFoldername.Name = "txbCloudFtpFoldername"
        Me.Label202.Name = "Label202"
        Me.Label203.Name = "Label203"
        Me.chbCloudFtpActiv.Name = "chbCloudFtpActiv"
        Me.txbCloudFtpServerAddress.Name = "txbCloudFtpServerAddress"
        Me.Label206.Name = "Label206"
        Me.chbCloudDeleteFileAfterProcess.Name = "chbCloudDeleteFileAfterProcess"
        Me.chbCloudGDriveRenameFileIfExist.Name = "chbCloudGDriveRenameFileIfExist"
        Me.ddlCloudSharepointBaseFolder.Name = "ddlCloudSharepointBaseFolder"
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.OpenASupportTicketToolStripMenuItem.Name = "OpenASupportTicketToolStripMenuItem"
        Me.RemoteSupportToolStripMenuItem.Name = "RemoteSupportToolStripMenuItem"
        Me.AdministratorGuideToolStripMenuItem.Name = "AdministratorGuideToolStripMenuItem"
        Me.chbBlankPageSplitting.Name = "chbBlankPageSplitting"
        Me.txbDeletePagesWithSpecificTextRegEx3G.Name = "txbDeletePagesWithSpecificTextRegEx3G"
        Me.txbDeletePagesWithSpecificTextRegEx3.Name = "txbDeletePagesWithSpecificTextRegEx3"
        Me.Label210.Name = "Label210"
        Me.txbDeletePagesWithSpecificTextRegEx2G.Name = "txbDeletePagesWithSpecificTextRegEx2G"
        Me.txbDeletePagesWithSpecificTextRegEx2.Name = "txbDeletePagesWithSpecificTextRegEx2"
        Me.Label209.Name = "Label209"
        Me.txbDeletePagesWithSpecificTextRegEx1G.Name = "txbDeletePagesWithSpecificTextRegEx1G"
        Me.Label208.Name = "Label208"
        Me.Label207.Name = "Label207"
        Me.txbDeletePagesWithSpecificTextRegEx1.Name = "txbDeletePagesWithSpecificTextRegEx1"
        Me.chbDeletePagesWithSpecificText.Name = "chbDeletePagesWithSpecificText"
        Me.CreateConfigurationBackupToolStripMenuItem.Name = "CreateConfigurationBackupToolStripMenuItem"
        Me.lblEnt5.Name = "lblEnt5"
        Me.chbPicFXEdgeEnhance.Name = "chbPicFXEdgeEnhance"
        Me.ddlLoggedInUserFromVar.Name = "ddlLoggedInUserFromVar"
        Me.lblLDAPLoggedInUSerFromVar.Name = "lblLDAPLoggedInUSerFromVar"
        Me.pnlIpaInpunt.Name = "pnlIpaInpunt"
        Me.lblInputIntegration.Name = "lblInputIntegration"
        Me.lblIntegrationName.Name = "lblIntegrationName"
        Me.txbIpaDesktopClient_ProcessName.Name = "txbIpaDesktopClient_ProcessName"
        Me.chbIpaDesktopClient_activ.Name = "chbIpaDesktopClient_activ"
        Me.balken23.Name = "balken23"
        Me.PictureBox23.Name = "PictureBox23"
        Me.chbCloudSharepointOnline.Name = "chbCloudSharepointOnline"
        Me.chbInputMoveFileAfterProcess.Name = "chbInputMoveFileAfterProcess"
        Me.txbInputMoveFileAfterProcessFoldername.Name = "txbInputMoveFileAfterProcessFoldername"
        Me.btnInputMoveFileAfterProcessSelectFolder.Name = "btnInputMoveFileAfterProcessSelectFolder"
        Me.txbFileFormatNotConvertableFolder.Name = "txbFileFormatNotConvertableFolder"
        Me.Label214.Name = "Label214"
        Me.Label213.Name = "Label213"
        Me.txbFileFormatNotConvertableEmail.Name = "txbFileFormatNotConvertableEmail"
        Me.chbFileFormatNotConvertableAlwaysMail.Name = "chbFileFormatNotConvertableAlwaysMail"
        Me.chbChangeFolderOwner.Name = "chbChangeFolderOwner"
        Me.Label216.Name = "Label216"
        Me.txbBC7IsJobSplitterValue.Name = "txbBC7IsJobSplitterValue"
        Me.chbBC7IsJobSplitter.Name = "chbBC7IsJobSplitter"
        Me.balken24.Name = "balken24"
        Me.PictureBox24.Name = "PictureBox24"
        Me.pnlXerox.Name = "pnlXerox"
        Me.Label211.Name = "Label211"
        Me.Label212.Name = "Label212"
        Me.Label217.Name = "Label217"
        Me.txbXeroxEmbProcessname.Name = "txbXeroxEmbProcessname"
        Me.chbXeroxEmbActive.Name = "chbXeroxEmbActive"
        Me.ddlXeroxEmbAusgabefarbe.Name = "ddlXeroxEmbAusgabefarbe"
        Me.Label221.Name = "Label221"
        Me.Label220.Name = "Label220"
        Me.Label219.Name = "Label219"
        Me.ddlXeroxEmbVorlagenaufdruck.Name = "ddlXeroxEmbVorlagenaufdruck"
        Me.Label218.Name = "Label218"
        Me.txbXeroxEmbDescription.Name = "txbXeroxEmbDescription"
        Me.Label226.Name = "Label226"
        Me.ddlXeroxEmbXst.Name = "ddlXeroxEmbXst"
        Me.Label225.Name = "Label225"
        Me.ddlXeroxEmbVorlagenformat.Name = "ddlXeroxEmbVorlagenformat"
        Me.Label223.Name = "Label223"
        Me.Label222.Name = "Label222"
        Me.ddlXeroxEmbAuflösung.Name = "ddlXeroxEmbAuflösung"
        Me.Label228.Name = "Label228"
        Me.ddlXeroxEmbOutputformat.Name = "ddlXeroxEmbOutputformat"
        Me.Label227.Name = "Label227"
        Me.TabPage20.Name = "TabPage20"
        Me.txbCloudWebdavPort.Name = "txbCloudWebdavPort"
        Me.Label232.Name = "Label232"
        Me.txbCloudWebdavUrl.Name = "txbCloudWebdavUrl"
        Me.Label229.Name = "Label229"
        Me.txbCloudWebdavPassword.Name = "txbCloudWebdavPassword"
        Me.Label230.Name = "Label230"
        Me.txbCloudWebdavUsername.Name = "txbCloudWebdavUsername"
        Me.Label231.Name = "Label231"
        Me.chbCloudWebdavEnabled.Name = "chbCloudWebdavEnabled"
        Me.chbJustMoveInputfileToOutputfolder.Name = "chbJustMoveInputfileToOutputfolder"
        Me.Label233.Name = "Label233"
        Me.pnlElneLin.Name = "pnlElneLin"
        Me.chbDAenabled.Name = "chbDAenabled"
        Me.balken25.Name = "balken25"
        Me.PictureBox25.Name = "PictureBox25"
        Me.chbScaleImageEnabled.Name = "chbScaleImageEnabled"
        Me.Label238.Name = "Label238"
        Me.txbScaleImageWidthThreshold.Name = "txbScaleImageWidthThreshold"
        Me.txbScaleImageHeightTarget.Name = "txbScaleImageHeightTarget"
        Me.Label236.Name = "Label236"
        Me.Label239.Name = "Label239"
        Me.txbScaleImageHeightThreshold.Name = "txbScaleImageHeightThreshold"
        Me.txbScaleImageWidthTarget.Name = "txbScaleImageWidthTarget"
        Me.Label237.Name = "Label237"
        Me.Label235.Name = "Label235"
        Me.ddlScaleImageInterpolation.Name = "ddlScaleImageInterpolation"
        Me.Label240.Name = "Label240"
        Me.TabControl6.Name = "TabControl6"
        Me.tabImageEnhancementBasic.Name = "tabImageEnhancementBasic"
        Me.tabImageEnhancementScaleImages.Name = "tabImageEnhancementScaleImages"
        Me.tabImageEnhancementRemoveColors.Name = "tabImageEnhancementRemoveColors"
        Me.Label164.Name = "Label164"
        Me.Label246.Name = "Label246"
        Me.Label245.Name = "Label245"
        Me.Label244.Name = "Label244"
        Me.Label243.Name = "Label243"
        Me.Label242.Name = "Label242"
        Me.Label241.Name = "Label241"
        Me.txbScaleImageResolution.Name = "txbScaleImageResolution"
        Me.Label249.Name = "Label249"
        Me.lblEnt2.Name = "lblEnt2"
        Me.chbTMActive.Name = "chbTMActive"
        Me.TabControl7.Name = "TabControl7"
        Me.TabNewTM.Name = "TabNewTM"
        Me.txbTemplateManagerTemplateDB.Name = "txbTemplateManagerTemplateDB"
        Me.Label250.Name = "Label250"
        Me.chbTemplateManagerNutzen.Name = "chbTemplateManagerNutzen"
        Me.TabOldTM.Name = "TabOldTM"
        Me.Label101.Name = "Label101"
        Me.DataGridView1.Name = "DataGridView1"
        Me.TemplateName.Name = "TemplateName"
        Me.Anker1.Name = "Anker1"
        Me.Anker2.Name = "Anker2"
        Me.Var1.Name = "Var1"
        Me.Var2.Name = "Var2"
        Me.Var3.Name = "Var3"
        Me.Var4.Name = "Var4"
        Me.Var5.Name = "Var5"
        Me.Var6.Name = "Var6"
        Me.Var7.Name = "Var7"
        Me.txbTemplateManagerTrainingspfad.Name = "txbTemplateManagerTrainingspfad"
        Me.Label254.Name = "Label254"
        Me.txbTemplateManagerMinimumConfidence.Name = "txbTemplateManagerMinimumConfidence"
        Me.Label253.Name = "Label253"
        Me.txbTemplateManagerImageDB.Name = "txbTemplateManagerImageDB"
        Me.Label252.Name = "Label252"
        Me.txbTemplateManagerDoctypeDB.Name = "txbTemplateManagerDoctypeDB"
        Me.Label251.Name = "Label251"
        Me.txbTemplateManagerEmail.Name = "txbTemplateManagerEmail"
        Me.Label255.Name = "Label255"
        Me.pcbStartTemplateManager.Name = "pcbStartTemplateManager"
        Me.tabPdfSecurity.Name = "tabPdfSecurity"
        Me.chbPdfEncryptionCanModify.Name = "chbPdfEncryptionCanModify"
        Me.chbPdfEncryptionCanPrint.Name = "chbPdfEncryptionCanPrint"
        Me.txbPdfEncryptionOwnerPass.Name = "txbPdfEncryptionOwnerPass"
        Me.chbPdfEncryptionCanCopy.Name = "chbPdfEncryptionCanCopy"
        Me.Label257.Name = "Label257"
        Me.txbPdfEncryptionUserPass.Name = "txbPdfEncryptionUserPass"
        Me.Label256.Name = "Label256"
        Me.chbPdfEncryptionEnabled.Name = "chbPdfEncryptionEnabled"
        Me.chbPdfEncryptionCanFillFields.Name = "chbPdfEncryptionCanFillFields"
        Me.chbPdfEncryptionCanAddNotes.Name = "chbPdfEncryptionCanAddNotes"
        Me.chbPdfEncryptionCanAssemble.Name = "chbPdfEncryptionCanAssemble"
        Me.chbPdfEncryptionCanCopyAccess.Name = "chbPdfEncryptionCanCopyAccess"
        Me.chbPdfEncryptionCanPrintFull.Name = "chbPdfEncryptionCanPrintFull"
        Me.lblTifCompression.Name = "lblTifCompression"
        Me.ddlTifCompression.Name = "ddlTifCompression"
        Me.chbAddMetafileToEmailAsAttachment.Name = "chbAddMetafileToEmailAsAttachment"
        Me.chbPdfAdvancedImageCompressionColorDetection.Name = "chbPdfAdvancedImageCompressionColorDetection"
        Me.TabPage21.Name = "TabPage21"
        Me.Label258.Name = "Label258"
        Me.Label260.Name = "Label260"
        Me.txbBC1IsJobSplitterValue.Name = "txbBC1IsJobSplitterValue"
        Me.Label261.Name = "Label261"
        Me.txbBC2IsJobSplitterValue.Name = "txbBC2IsJobSplitterValue"
        Me.Label262.Name = "Label262"
        Me.txbBC3IsJobSplitterValue.Name = "txbBC3IsJobSplitterValue"
        Me.Label263.Name = "Label263"
        Me.txbBC4IsJobSplitterValue.Name = "txbBC4IsJobSplitterValue"
        Me.Label264.Name = "Label264"
        Me.txbBC5IsJobSplitterValue.Name = "txbBC5IsJobSplitterValue"
        Me.Label265.Name = "Label265"
        Me.txbBC6IsJobSplitterValue.Name = "txbBC6IsJobSplitterValue"
        Me.Label266.Name = "Label266"
        Me.txbZUGFeRD_Profil.Name = "txbZUGFeRD_Profil"
        Me.chbZUGFeRD.Name = "chbZUGFeRD"
        Me.Label267.Name = "Label267"
        Me.txbEmbeddFileEmbeddedFilename.Name = "txbEmbeddFileEmbeddedFilename"
        Me.Label268.Name = "Label268"
        Me.txbEmbeddFileExtension.Name = "txbEmbeddFileExtension"
        Me.chbNoSecondMetafileIfScanToExistingPDF.Name = "chbNoSecondMetafileIfScanToExistingPDF"
        Me.chbConvertXmlToPDFDeleteXml.Name = "chbConvertXmlToPDFDeleteXml"
        Me.chbEmbeddFileInPdf.Name = "chbEmbeddFileInPdf"
        Me.chbEmbeddFileDeleteAfter.Name = "chbEmbeddFileDeleteAfter"
        Me.Label269.Name = "Label269"
        Me.txbHelperBCConvert1bppTreshold.Name = "txbHelperBCConvert1bppTreshold"
        Me.Label270.Name = "Label270"
        Me.txbLDAPHomeDirExchange.Name = "txbLDAPHomeDirExchange"
        Me.chbWriteXmlCopy.Name = "chbWriteXmlCopy"
        Me.chbBC6IsJobSplitter.Name = "chbBC6IsJobSplitter"
        Me.chbBC5IsJobSplitter.Name = "chbBC5IsJobSplitter"
        Me.chbBC4IsJobSplitter.Name = "chbBC4IsJobSplitter"
        Me.chbBC3IsJobSplitter.Name = "chbBC3IsJobSplitter"
        Me.chbBC2IsJobSplitter.Name = "chbBC2IsJobSplitter"
        Me.chbBC1IsJobSplitter.Name = "chbBC1IsJobSplitter"
        Me.chbDeleteOrgFilepathAfterProcess.Name = "chbDeleteOrgFilepathAfterProcess"
        Me.chbTheTextInEmailBody.Name = "chbTheTextInEmailBody"
        Me.chbWriteMetaDateToPDF.Name = "chbWriteMetaDateToPDF"
        Me.chbReadDatamatrixOnLastPage.Name = "chbReadDatamatrixOnLastPage"
        Me.chbSAPExportfileANSI.Name = "chbSAPExportfileANSI"
        Me.chbSwissQr.Name = "chbSwissQr"
        Me.btnTMPath1.Name = "btnTMPath1"
        Me.btnTMPath4.Name = "btnTMPath4"
        Me.btnTMPath3.Name = "btnTMPath3"
        Me.btnTMPath2.Name = "btnTMPath2"
        Me.lblLDAPAdditionalField.Name = "lblLDAPAdditionalField"
        Me.txbLDAPAdditionalField.Name = "txbLDAPAdditionalField"
        Me.TabPage22.Name = "TabPage22"
        Me.btnSelectWatchedFolder.Name = "btnSelectWatchedFolder"
        Me.txbWatchedFolderToAdd.Name = "txbWatchedFolderToAdd"
        Me.Label259.Name = "Label259"
        Me.pcbDeleteWatchedFolder.Name = "pcbDeleteWatchedFolder"
        Me.pcbAddWatchedFolder.Name = "pcbAddWatchedFolder"
        Me.lstWatchedFolder.Name = "lstWatchedFolder"
        Me.Label271.Name = "Label271"
        Me.RecreateWatchedFoldersFromDatabaseToolStripMenuItem.Name = "RecreateWatchedFoldersFromDatabaseToolStripMenuItem"
        Me.QueuedToolStripMenuItem.Name = "QueuedToolStripMenuItem"
        Me.ShowQueuedFilesToolStripMenuItem.Name = "ShowQueuedFilesToolStripMenuItem"
        Me.DeleteAllQueuedFilesToolStripMenuItem.Name = "DeleteAllQueuedFilesToolStripMenuItem"
        Me.lblPagesProcessed.Name = "lblPagesProcessed"
        Me.Label273.Name = "Label273"
        Me.Label272.Name = "Label272"
        Me.ddlDocStoreBox.Name = "ddlDocStoreBox"
        Me.ddlDocStoreRoom.Name = "ddlDocStoreRoom"
        Me.ddlDocStoreDoctype.Name = "ddlDocStoreDoctype"
        Me.Label274.Name = "Label274"
        Me.txbDocstorePassword.Name = "txbDocstorePassword"
        Me.txbDocstoreUsername.Name = "txbDocstoreUsername"
        Me.TabPage23.Name = "TabPage23"
        Me.chbPDFUseMRCCompression.Name = "chbPDFUseMRCCompression"
        Me.lblCompression.Name = "lblCompression"
        Me.chbQualAllGray.Name = "chbQualAllGray"
        Me.lblPack3.Name = "lblPack3"
        Me.lblPack2.Name = "lblPack2"
        Me.lblPack1.Name = "lblPack1"
        Me.txbScaleFactor.Name = "txbScaleFactor"
        Me.lblPackScale.Name = "lblPackScale"
        Me.chbQualAllBW.Name = "chbQualAllBW"
        Me.txbQualGray.Name = "txbQualGray"
        Me.txbQualColor.Name = "txbQualColor"
        Me.lblPackQualGray.Name = "lblPackQualGray"
        Me.lblPackQualColor.Name = "lblPackQualColor"
        Me.chbPackPDF.Name = "chbPackPDF"
        Me.chbLanguageV6.Name = "chbLanguageV6"
        Me.lblOcrLanguanges.Name = "lblOcrLanguanges"
        Me.chbFaxDeleteProcessedFileAfterFax.Name = "chbFaxDeleteProcessedFileAfterFax"
        Me.chbExtendMetadataFileIfExists.Name = "chbExtendMetadataFileIfExists"
        Me.chbOverwriteMetadataFileIfExists.Name = "chbOverwriteMetadataFileIfExists"
        Me.pnlIpaMetadata.Name = "pnlIpaMetadata"
        Me.ddlIPAMetadataSelector.Name = "ddlIPAMetadataSelector"
        Me.txbIPAMetadataSelector.Name = "txbIPAMetadataSelector"
        Me.TabPage10.Name = "TabPage10"
        Me.chbToccoStoreInTocco.Name = "chbToccoStoreInTocco"
        Me.txbToccoXBusinessHeader.Name = "txbToccoXBusinessHeader"
        Me.Label34.Name = "Label34"
        Me.txbToccoUrl.Name = "txbToccoUrl"
        Me.Label234.Name = "Label234"
        Me.txbToccoApiKey.Name = "txbToccoApiKey"
        Me.Label247.Name = "Label247"
        Me.txbToccoUser.Name = "txbToccoUser"
        Me.Label248.Name = "Label248"
        Me.btnToccoTestConnection.Name = "btnToccoTestConnection"
        Me.txbToccoInfoMail.Name = "txbToccoInfoMail"
        Me.Label275.Name = "Label275"
        Me.TabPage24.Name = "TabPage24"
        Me.txbVitecInfoMail.Name = "txbVitecInfoMail"
        Me.Label276.Name = "Label276"
        Me.chbVitecStoreInVitec.Name = "chbVitecStoreInVitec"
        Me.Label277.Name = "Label277"
        Me.txbVitecUrl.Name = "txbVitecUrl"
        Me.Label278.Name = "Label278"
        Me.txbVitecPass.Name = "txbVitecPass"
        Me.Label279.Name = "Label279"
        Me.txbVitecUser.Name = "txbVitecUser"
        Me.Label280.Name = "Label280"
        Me.chbVitecAdvertise.Name = "chbVitecAdvertise"
        Me.lblTifRes2.Name = "lblTifRes2"
        Me.lblTifRes1.Name = "lblTifRes1"
        Me.ddlDPIConvert2TIF.Name = "ddlDPIConvert2TIF"
        Me.txbToccoResourcePk.Name = "txbToccoResourcePk"
        Me.Label123.Name = "Label123"
        Me.TabPage25.Name = "TabPage25"
        Me.btnOmrTemplateCreator.Name = "btnOmrTemplateCreator"
        Me.Label281.Name = "Label281"
        Me.Label169.Name = "Label169"
        Me.txbOmrCsvFilePath.Name = "txbOmrCsvFilePath"
        Me.Label282.Name = "Label282"
        Me.lblEnt6.Name = "lblEnt6"
        Me.TabPage26.Name = "TabPage26"
        Me.btnOneDriveCreateAccessToken.Name = "btnOneDriveCreateAccessToken"
        Me.txbOneDriveClientID.Name = "txbOneDriveClientID"
        Me.Label283.Name = "Label283"
        Me.txbOneDrivePath.Name = "txbOneDrivePath"
        Me.Label285.Name = "Label285"
        Me.txbOneDriveSecretValue.Name = "txbOneDriveSecretValue"
        Me.Label284.Name = "Label284"
        Me.txbOneDriveMsGraphAzureAdJson.Name = "txbOneDriveMsGraphAzureAdJson"
        Me.chbOneDriveActive.Name = "chbOneDriveActive"
        Me.Label286.Name = "Label286"
        Me.Label287.Name = "Label287"
        Me.ddlCloudOneDriveVariablesFilename.Name = "ddlCloudOneDriveVariablesFilename"
        Me.Label137.Name = "Label137"
        Me.chbWatchMailbox.Name = "chbWatchMailbox"
        Me.TabControl8.Name = "TabControl8"
        Me.TabPage27.Name = "TabPage27"
        Me.Label136.Name = "Label136"
        Me.txbCheckMailEveryXSeconds.Name = "txbCheckMailEveryXSeconds"
        Me.Label135.Name = "Label135"
        Me.Label134.Name = "Label134"
        Me.btnTestMailSettings.Name = "btnTestMailSettings"
        Me.ddlServertyp.Name = "ddlServertyp"
        Me.Label129.Name = "Label129"
        Me.chbSSL.Name = "chbSSL"
        Me.Label131.Name = "Label131"
        Me.txbPass.Name = "txbPass"
        Me.Label132.Name = "Label132"
        Me.txbUser.Name = "txbUser"
        Me.Label133.Name = "Label133"
        Me.txbMailServer.Name = "txbMailServer"
        Me.TabPage28.Name = "TabPage28"
        Me.TabPage29.Name = "TabPage29"
        Me.Label157.Name = "Label157"
        Me.txbEmailAttachmentMinimumSize.Name = "txbEmailAttachmentMinimumSize"
        Me.Label158.Name = "Label158"
        Me.chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted.Name = "chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted"
        Me.Label29.Name = "Label29"
        Me.txbChangeEmailSubjectTo.Name = "txbChangeEmailSubjectTo"
        Me.ddlChangeEmailSubjectTo.Name = "ddlChangeEmailSubjectTo"
        Me.lblIMAPFolder.Name = "lblIMAPFolder"
        Me.txbEmailImapMoveToFolder.Name = "txbEmailImapMoveToFolder"
        Me.Label215.Name = "Label215"
        Me.txbEmailSaveAttachmentsInSeperateFolderName.Name = "txbEmailSaveAttachmentsInSeperateFolderName"
        Me.ddlVarEmailSaveAttachmentsInSeperateFolderName.Name = "ddlVarEmailSaveAttachmentsInSeperateFolderName"
        Me.chbEmailSaveAttachmentsInSeperateFolder.Name = "chbEmailSaveAttachmentsInSeperateFolder"
        Me.chbAttachMailbodyToFile.Name = "chbAttachMailbodyToFile"
        Me.chbGetAlsoBodyOfEmail.Name = "chbGetAlsoBodyOfEmail"
        Me.chbDeleteMailAfterProcess.Name = "chbDeleteMailAfterProcess"
        Me.chbEmailExtFilter_activ.Name = "chbEmailExtFilter_activ"
        Me.pnlEmailExtFilter.Name = "pnlEmailExtFilter"
        Me.Label294.Name = "Label294"
        Me.Label293.Name = "Label293"
        Me.Label292.Name = "Label292"
        Me.txbEmailExtFilter_RefusedBody.Name = "txbEmailExtFilter_RefusedBody"
        Me.Label291.Name = "Label291"
        Me.txbEmailExtFilter_RefusedSubject.Name = "txbEmailExtFilter_RefusedSubject"
        Me.chbEmailExtFilter_SendRefusedBackToSender.Name = "chbEmailExtFilter_SendRefusedBackToSender"
        Me.Label290.Name = "Label290"
        Me.Label289.Name = "Label289"
        Me.txbEmailExtFilter_AddEmailsForRefused.Name = "txbEmailExtFilter_AddEmailsForRefused"
        Me.Label288.Name = "Label288"
        Me.txbEmailExtFilter_WhitelistFormats.Name = "txbEmailExtFilter_WhitelistFormats"
        Me.txbEmailExtFilter_AllowedFormats.Name = "txbEmailExtFilter_AllowedFormats"
        Me.Label138.Name = "Label138"
        Me.Label295.Name = "Label295"
        Me.txbEmailExtFilter_MinNoAttachments.Name = "txbEmailExtFilter_MinNoAttachments"
        Me.Label297.Name = "Label297"
        Me.Label296.Name = "Label296"
        Me.txbEmailExtFilter_MaxNoAttachments.Name = "txbEmailExtFilter_MaxNoAttachments"
        Me.RefreshAndCheckConfigurationToolStripMenuItem.Name = "RefreshAndCheckConfigurationToolStripMenuItem"
        Me.SendTestEmailToolStripMenuItem.Name = "SendTestEmailToolStripMenuItem"
        Me.TabControl9.Name = "TabControl9"
        Me.TabPage30.Name = "TabPage30"
        Me.TabPage31.Name = "TabPage31"
        Me.txbGetEmailsInProcessO365OAuthToken.Name = "txbGetEmailsInProcessO365OAuthToken"
        Me.Label298.Name = "Label298"
        Me.btnGetEmailsInProcessO365OAuthSignOut.Name = "btnGetEmailsInProcessO365OAuthSignOut"
        Me.btnGetEmailsInProcessO365OAuthConnect.Name = "btnGetEmailsInProcessO365OAuthConnect"
        Me.txbGetEmailsInProcessO365OAuthClientId.Name = "txbGetEmailsInProcessO365OAuthClientId"
        Me.Label130.Name = "Label130"
        Me.txbEmailExtFilter_SendBackInCaseProblematicSender.Name = "txbEmailExtFilter_SendBackInCaseProblematicSender"
        Me.Label300.Name = "Label300"
        Me.txbEmailExtFilter_ListOfProblematicSenders.Name = "txbEmailExtFilter_ListOfProblematicSenders"
        Me.Label299.Name = "Label299"
        Me.ddlDocStoreAkte.Name = "ddlDocStoreAkte"
        Me.Label302.Name = "Label302"
        Me.ddlDocStoreDataset.Name = "ddlDocStoreDataset"
        Me.ddlDocStoreObject.Name = "ddlDocStoreObject"
        Me.Label301.Name = "Label301"
        Me.chbEmailSplitAttachment.Name = "chbEmailSplitAttachment"
        Me.TabPage32.Name = "TabPage32"
        Me.txbEGeckoOrganisationunit.Name = "txbEGeckoOrganisationunit"
        Me.Label303.Name = "Label303"
        Me.chbEGeckoStoreInEGecko.Name = "chbEGeckoStoreInEGecko"
        Me.txbEGeckoUri.Name = "txbEGeckoUri"
        Me.Label305.Name = "Label305"
        Me.txbEGeckoPassword.Name = "txbEGeckoPassword"
        Me.Label306.Name = "Label306"
        Me.txbEGeckoUsername.Name = "txbEGeckoUsername"
        Me.Label307.Name = "Label307"
        Me.chbFillAllBarcodesInDocument.Name = "chbFillAllBarcodesInDocument"
        Me.TabPage33.Name = "TabPage33"
        Me.btnEfaliaTest.Name = "btnEfaliaTest"
        Me.txbEfaliaBanetteId.Name = "txbEfaliaBanetteId"
        Me.Label304.Name = "Label304"
        Me.chbEfaliaActive.Name = "chbEfaliaActive"
        Me.txbEfaliaUri.Name = "txbEfaliaUri"
        Me.Label309.Name = "Label309"
        Me.txbEfaliaPass.Name = "txbEfaliaPass"
        Me.Label310.Name = "Label310"
        Me.txbEfaliaUser.Name = "txbEfaliaUser"
        Me.Label311.Name = "Label311"
        Me.txbEfaliaGabaritId.Name = "txbEfaliaGabaritId"
        Me.Label308.Name = "Label308"
        Me.chbConvertXmlToPDF.Name = "chbConvertXmlToPDF"
        Me.tbpKI.Name = "tbpKI"
        Me.TabControl10.Name = "TabControl10"
        Me.tbpKiGenerelleEinstellungen.Name = "tbpKiGenerelleEinstellungen"
        Me.tbpKiPrompt.Name = "tbpKiPrompt"
        Me.tbpKiBatchSplit.Name = "tbpKiBatchSplit"
        Me.ddlChatGptKiModell.Name = "ddlChatGptKiModell"
        Me.Label314.Name = "Label314"
        Me.txbChatGptWordLimit.Name = "txbChatGptWordLimit"
        Me.Label313.Name = "Label313"
        Me.txbChatGptTemperature.Name = "txbChatGptTemperature"
        Me.Label312.Name = "Label312"
        Me.chbChatGtpRecognizeDoctype.Name = "chbChatGtpRecognizeDoctype"
        Me.linkChatGPTPrvacy.Name = "linkChatGPTPrvacy"
        Me.chbChatGptAcceptPrivacy.Name = "chbChatGptAcceptPrivacy"
        Me.btnTestChatGPT.Name = "btnTestChatGPT"
        Me.txbChatGptPrompt.Name = "txbChatGptPrompt"
        Me.Label318.Name = "Label318"
        Me.Label322.Name = "Label322"
        Me.chbAiBatchEnabled.Name = "chbAiBatchEnabled"
        Me.txbAiBatchHoldVariables.Name = "txbAiBatchHoldVariables"
        Me.Label315.Name = "Label315"
        Me.Label316.Name = "Label316"
        Me.txbAiBatchAdditionalInfo.Name = "txbAiBatchAdditionalInfo"
        Me.btnAiBatchStoreFolder.Name = "btnAiBatchStoreFolder"
        Me.Label317.Name = "Label317"
        Me.txbAiBatchStoreFolder.Name = "txbAiBatchStoreFolder"
        Me.chbEmailDownloadEmlMsg.Name = "chbEmailDownloadEmlMsg"
        Me.TabControl11.Name = "TabControl11"
        Me.tabEml.Name = "tabEml"
        Me.tabAttachments.Name = "tabAttachments"
        Me.Label319.Name = "Label319"
        Me.lblAiCost.Name = "lblAiCost"
        Me.lblAiBudget.Name = "lblAiBudget"
        Me.Label320.Name = "Label320"
        Me.tbpKiDocumentSplitting.Name = "tbpKiDocumentSplitting"
        Me.chbAiBatchSplit.Name = "chbAiBatchSplit"
        Me.Label321.Name = "Label321"
        Me.ddlChatGptKIAufgabe.Name = "ddlChatGptKIAufgabe"
        Me.Label323.Name = "Label323"
        Me.ddlGetEmailsInProcessSelectedImapFolder.Name = "ddlGetEmailsInProcessSelectedImapFolder"
        Me.Label324.Name = "Label324"
        Me.btnCloudSharePointTestConnection.Name = "btnCloudSharePointTestConnection"
        Me.txbCloudSharePointTenantID.Name = "txbCloudSharePointTenantID"
        Me.Label325.Name = "Label325"
        Me.txbGetEmailsInProcessFrom.Name = "txbGetEmailsInProcessFrom"
        Me.txbGetEmailsInProcessTo.Name = "txbGetEmailsInProcessTo"
        Me.rdbGetEmailsInProcessNoEmailServerIMAP.Name = "rdbGetEmailsInProcessNoEmailServerIMAP"
        Me.rdbGetEmailsInProcessUseIMAP.Name = "rdbGetEmailsInProcessUseIMAP"
        Me.txbGetEmailsInProcessIMAPServer.Name = "txbGetEmailsInProcessIMAPServer"
        Me.txbGetEmailsInProcessIMAPPort.Name = "txbGetEmailsInProcessIMAPPort"
        Me.txbGetEmailsInProcessIMAPUsername.Name = "txbGetEmailsInProcessIMAPUsername"
        Me.txbGetEmailsInProcessIMAPPassword.Name = "txbGetEmailsInProcessIMAPPassword"
        Me.rdbGetEmailsInProcessUseOAUTH2.Name = "rdbGetEmailsInProcessUseOAUTH2"
        Me.txbGetEmailsInProcessOAUTH2ClientID.Name = "txbGetEmailsInProcessOAUTH2ClientID"
        Me.txbGetEmailsInProcessOAUTH2ClientSecret.Name = "txbGetEmailsInProcessOAUTH2ClientSecret"
        Me.txbGetEmailsInProcessOAUTH2TenantID.Name = "txbGetEmailsInProcessOAUTH2TenantID"
        Me.rdbGetEmailsInProcessNoEmailServerPOP3.Name = "rdbGetEmailsInProcessNoEmailServerPOP3"
        Me.rdbGetEmailsInProcessUsePOP3.Name = "rdbGetEmailsInProcessUsePOP3"
        Me.txbGetEmailsInProcessPOP3Server.Name = "txbGetEmailsInProcessPOP3Server"
        Me.txbGetEmailsInProcessPOP3Port.Name = "txbGetEmailsInProcessPOP3Port"
        Me.txbGetEmailsInProcessPOP3Username.Name = "txbGetEmailsInProcessPOP3Username"
        Me.txbGetEmailsInProcessPOP3Password.Name = "txbGetEmailsInProcessPOP3Password"
        Me.txbOpenApiKey.Name = "txbOpenApiKey"
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DateiToolStripMenuItem, Me.GenerelleEinstellungenToolStripMenuItem, Me.LoadBalancingToolStripMenuItem, Me.QueuedToolStripMenuItem, Me.HilfeToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.VersionsinfoToolStripMenuItem, Me.RegistrierungToolStripMenuItem, Me.ViewLogfileToolStripMenuItem, Me.DocumentTesterToolStripMenuItem, Me.BarcodepageGeneratorToolStripMenuItem, Me.RefreshAndCheckConfigurationToolStripMenuItem, Me.BeendenToolStripMenuItem})
        Me.GenerelleEinstellungenToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SMTPServerToolStripMenuItem, Me.SendTestEmailToolStripMenuItem, Me.DigitalCertificateExistsToolStripMenuItem, Me.DeactivateSecurityForLoopsToolStripMenuItem, Me.DeleteLogfileDailyAt1amToolStripMenuItem, Me.CreateConfigurationBackupToolStripMenuItem, Me.CheckForUpdatesInternetConnectionRequiredToolStripMenuItem, Me.RecreateWatchedFoldersFromDatabaseToolStripMenuItem})
        Me.LoadBalancingToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ThisIsAMasterServerToolStripMenuItem, Me.ThisIsASlaveServerToolStripMenuItem})
        Me.QueuedToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ShowQueuedFilesToolStripMenuItem, Me.DeleteAllQueuedFilesToolStripMenuItem})
        Me.HilfeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IchHabeEineFrageRufenSieMichZurückToolStripMenuItem, Me.RemotesupporttoolStartenToolStripMenuItem})
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenASupportTicketToolStripMenuItem, Me.RemoteSupportToolStripMenuItem, Me.AdministratorGuideToolStripMenuItem})
        Me.MenuStrip1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.TemplateName, Me.Anker1, Me.Anker2, Me.Var1, Me.Var2, Me.Var3, Me.Var4, Me.Var5, Me.Var6, Me.Var7})
        Me.TemplateName.HeaderText = "TemplateName"
        Me.Anker1.HeaderText = "Anker1"
        Me.Anker2.HeaderText = "Anker2"
        Me.Var1.HeaderText = "Var1"
        Me.Var2.HeaderText = "Var2"
        Me.Var3.HeaderText = "Var3"
        Me.Var4.HeaderText = "Var4"
        Me.Var5.HeaderText = "Var5"
        Me.Var6.HeaderText = "Var6"
        Me.Var7.HeaderText = "Var7"
        Me.lstDataExchanger.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colVariable, Me.colCommand, Me.colValue1, Me.colValue2})
        Me.colVariable.Width = 100
        Me.colCommand.Width = 100
        Me.colValue1.Width = 100
        Me.colValue2.Width = 100
        Me.lstDataExchanger.View = System.Windows.Forms.View.Details
        Me.lstDataExchanger.FullRowSelect = True
        Me.lstWatchedFolder.View = System.Windows.Forms.View.List
        Me.SplitContainerMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainerMain.Size = New System.Drawing.Size(1280, 736)
        Me.SplitContainerMain.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainerMain.SplitterDistance = 270
        Me.SplitContainerMain.Panel1.AutoScroll = True
        Me.tvwFolder.Dock = System.Windows.Forms.DockStyle.None
        Me.pnlConfiguations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlConfiguations.AutoScroll = True
        Me.tvwFolder.Location = New System.Drawing.Point(8, 240)
        Me.tvwFolder.Size = New System.Drawing.Size(200, 300)
        Me.txbRootfolder.Location = New System.Drawing.Point(8, 8)
        Me.txbRootfolder.Size = New System.Drawing.Size(200, 20)
        Me.Label1.Location = New System.Drawing.Point(8, 36)
        Me.Label1.AutoSize = True
        Me.btnRootFolder.Location = New System.Drawing.Point(8, 64)
        Me.btnRootFolder.Size = New System.Drawing.Size(100, 23)
        Me.chbWatchSubfolder.Location = New System.Drawing.Point(8, 92)
        Me.chbWatchSubfolder.AutoSize = True
        Me.lblSubfolderTreeviewDescription.Location = New System.Drawing.Point(8, 120)
        Me.lblSubfolderTreeviewDescription.AutoSize = True
        Me.pnlConfiguations.AutoScroll = True
        Me.tabFolderconfig.Location = New System.Drawing.Point(8, 100)
        Me.tabFolderconfig.Size = New System.Drawing.Size(1055, 762)
        Me.tbpEingabe.AutoScroll = True
        Me.tbpProzess.AutoScroll = True
        Me.tbpAusgabe.AutoScroll = True
        Me.Label4.Location = New System.Drawing.Point(8, 8)
        Me.Label4.AutoSize = True
        Me.btnSpeichernSubFolder.Location = New System.Drawing.Point(238, 8)
        Me.btnSpeichernSubFolder.Size = New System.Drawing.Size(100, 23)
        Me.txbLastFoundConfigFile.Location = New System.Drawing.Point(468, 8)
        Me.txbLastFoundConfigFile.Size = New System.Drawing.Size(200, 20)
        Me.imgDeleteConfig.Location = New System.Drawing.Point(698, 8)
        Me.imgDeleteConfig.Size = New System.Drawing.Size(100, 23)
        Me.imgConfig.Location = New System.Drawing.Point(8, 36)
        Me.imgConfig.Size = New System.Drawing.Size(100, 23)
        Me.imgNoConfig.Location = New System.Drawing.Point(238, 36)
        Me.imgNoConfig.Size = New System.Drawing.Size(100, 23)
        Me.lblNoConfig.Location = New System.Drawing.Point(468, 36)
        Me.lblNoConfig.AutoSize = True
        Me.lblConfig.Location = New System.Drawing.Point(698, 36)
        Me.lblConfig.AutoSize = True
        Me.lblProzess.Location = New System.Drawing.Point(8, 64)
        Me.lblProzess.AutoSize = True
        Me.PictureBox4.Location = New System.Drawing.Point(5, 161)
        Me.PictureBox4.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.Location = New System.Drawing.Point(5, 109)
        Me.PictureBox3.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.Location = New System.Drawing.Point(5, 57)
        Me.PictureBox2.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(5, 5)
        Me.PictureBox1.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPDFSettings.Location = New System.Drawing.Point(65, 0)
        Me.pnlPDFSettings.Size = New System.Drawing.Size(970, 714)
        Me.pnlPDFSettings.AutoScroll = True
        Me.Label30.Location = New System.Drawing.Point(8, 8)
        Me.Label30.AutoSize = True
        Me.pnlOCR.Location = New System.Drawing.Point(65, 0)
        Me.pnlOCR.Size = New System.Drawing.Size(970, 714)
        Me.pnlOCR.AutoScroll = True
        Me.Label6.Location = New System.Drawing.Point(8, 8)
        Me.Label6.AutoSize = True
        Me.Label37.Location = New System.Drawing.Point(238, 8)
        Me.Label37.AutoSize = True
        Me.pnlBarcode.Location = New System.Drawing.Point(65, 0)
        Me.pnlBarcode.Size = New System.Drawing.Size(970, 714)
        Me.pnlBarcode.AutoScroll = True
        Me.chbDeleteBarcodepage.Location = New System.Drawing.Point(8, 8)
        Me.chbDeleteBarcodepage.AutoSize = True
        Me.lblBarcodesplit2.Location = New System.Drawing.Point(238, 8)
        Me.lblBarcodesplit2.AutoSize = True
        Me.ddlBarcodetypTrennen.Location = New System.Drawing.Point(468, 8)
        Me.ddlBarcodetypTrennen.Size = New System.Drawing.Size(200, 21)
        Me.lblBarcodesplit1.Location = New System.Drawing.Point(698, 8)
        Me.lblBarcodesplit1.AutoSize = True
        Me.txbBarcodeSplitValue.Location = New System.Drawing.Point(8, 36)
        Me.txbBarcodeSplitValue.Size = New System.Drawing.Size(200, 20)
        Me.chbBarcodeSplit.Location = New System.Drawing.Point(238, 36)
        Me.chbBarcodeSplit.AutoSize = True
        Me.Label33.Location = New System.Drawing.Point(468, 36)
        Me.Label33.AutoSize = True
        Me.pnlStamps.Location = New System.Drawing.Point(65, 0)
        Me.pnlStamps.Size = New System.Drawing.Size(970, 714)
        Me.pnlStamps.AutoScroll = True
        Me.Label32.Location = New System.Drawing.Point(8, 8)
        Me.Label32.AutoSize = True
        Me.PictureBox5.Location = New System.Drawing.Point(5, 5)
        Me.PictureBox5.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox6.Location = New System.Drawing.Point(5, 5)
        Me.PictureBox6.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label44.Location = New System.Drawing.Point(238, 8)
        Me.Label44.AutoSize = True
        Me.Label43.Location = New System.Drawing.Point(468, 8)
        Me.Label43.AutoSize = True
        Me.PictureBox8.Location = New System.Drawing.Point(5, 213)
        Me.PictureBox8.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlOtherSettings.Location = New System.Drawing.Point(65, 0)
        Me.pnlOtherSettings.Size = New System.Drawing.Size(970, 714)
        Me.pnlOtherSettings.AutoScroll = True
        Me.lblFixedPageSplittingValue.Location = New System.Drawing.Point(8, 8)
        Me.lblFixedPageSplittingValue.AutoSize = True
        Me.txbFixedPageSplittingValue.Location = New System.Drawing.Point(238, 8)
        Me.txbFixedPageSplittingValue.Size = New System.Drawing.Size(200, 20)
        Me.Label47.Location = New System.Drawing.Point(468, 8)
        Me.Label47.AutoSize = True
        Me.chbFixedPageSplitting.Location = New System.Drawing.Point(698, 8)
        Me.chbFixedPageSplitting.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(8, 36)
        Me.Label48.AutoSize = True
        Me.lblFixedPageSplitActive.Location = New System.Drawing.Point(238, 36)
        Me.lblFixedPageSplitActive.AutoSize = True
        Me.lblBarcodeSplitActive.Location = New System.Drawing.Point(468, 36)
        Me.lblBarcodeSplitActive.AutoSize = True
        Me.Label41.Location = New System.Drawing.Point(698, 36)
        Me.Label41.AutoSize = True
        Me.Label40.Location = New System.Drawing.Point(8, 64)
        Me.Label40.AutoSize = True
        Me.txbBlankPageConfidence.Location = New System.Drawing.Point(238, 64)
        Me.txbBlankPageConfidence.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteBlankPages.Location = New System.Drawing.Point(468, 64)
        Me.chbDeleteBlankPages.AutoSize = True
        Me.pnlAusgabeFilesystem.Location = New System.Drawing.Point(65, 0)
        Me.pnlAusgabeFilesystem.Size = New System.Drawing.Size(954, 656)
        Me.pnlAusgabeFilesystem.AutoScroll = True
        Me.Label45.Location = New System.Drawing.Point(8, 8)
        Me.Label45.AutoSize = True
        Me.ddlOutputFormat.Location = New System.Drawing.Point(238, 8)
        Me.ddlOutputFormat.Size = New System.Drawing.Size(200, 21)
        Me.ddlFileNameVariables.Location = New System.Drawing.Point(468, 8)
        Me.ddlFileNameVariables.Size = New System.Drawing.Size(200, 21)
        Me.txbFinalFileName.Location = New System.Drawing.Point(698, 8)
        Me.txbFinalFileName.Size = New System.Drawing.Size(200, 20)
        Me.txbFinalStorePath.Location = New System.Drawing.Point(8, 36)
        Me.txbFinalStorePath.Size = New System.Drawing.Size(200, 20)
        Me.ddlStorePathVariables.Location = New System.Drawing.Point(238, 36)
        Me.ddlStorePathVariables.Size = New System.Drawing.Size(200, 21)
        Me.Label38.Location = New System.Drawing.Point(468, 36)
        Me.Label38.AutoSize = True
        Me.Label36.Location = New System.Drawing.Point(698, 36)
        Me.Label36.AutoSize = True
        Me.Label35.Location = New System.Drawing.Point(8, 64)
        Me.Label35.AutoSize = True
        Me.pnlScan2Home.Location = New System.Drawing.Point(65, 0)
        Me.pnlScan2Home.Size = New System.Drawing.Size(954, 656)
        Me.pnlScan2Home.AutoScroll = True
        Me.PictureBox9.Location = New System.Drawing.Point(5, 109)
        Me.PictureBox9.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label51.Location = New System.Drawing.Point(8, 8)
        Me.Label51.AutoSize = True
        Me.lblLDAPExample.Location = New System.Drawing.Point(238, 8)
        Me.lblLDAPExample.AutoSize = True
        Me.lblLDAPRoot.Location = New System.Drawing.Point(468, 8)
        Me.lblLDAPRoot.AutoSize = True
        Me.txbLDAProot.Location = New System.Drawing.Point(698, 8)
        Me.txbLDAProot.Size = New System.Drawing.Size(200, 20)
        Me.chbLDAPActiv.Location = New System.Drawing.Point(8, 36)
        Me.chbLDAPActiv.AutoSize = True
        Me.Label52.Location = New System.Drawing.Point(238, 36)
        Me.Label52.AutoSize = True
        Me.lblLDAPSearchvalueExample.Location = New System.Drawing.Point(468, 36)
        Me.lblLDAPSearchvalueExample.AutoSize = True
        Me.lblLDAPSearchvalue.Location = New System.Drawing.Point(698, 36)
        Me.lblLDAPSearchvalue.AutoSize = True
        Me.txbLDAPSearchvalue.Location = New System.Drawing.Point(8, 64)
        Me.txbLDAPSearchvalue.Size = New System.Drawing.Size(200, 20)
        Me.chbErweiterteLDAPEinstellungen.Location = New System.Drawing.Point(238, 64)
        Me.chbErweiterteLDAPEinstellungen.AutoSize = True
        Me.lblAddBarcode6.Location = New System.Drawing.Point(468, 64)
        Me.lblAddBarcode6.AutoSize = True
        Me.txbAddBarcodeTopLeft.Location = New System.Drawing.Point(698, 64)
        Me.txbAddBarcodeTopLeft.Size = New System.Drawing.Size(200, 20)
        Me.txbAddBarcodeTop.Location = New System.Drawing.Point(8, 92)
        Me.txbAddBarcodeTop.Size = New System.Drawing.Size(200, 20)
        Me.ddlAddBarcodeVariables.Location = New System.Drawing.Point(238, 92)
        Me.ddlAddBarcodeVariables.Size = New System.Drawing.Size(200, 21)
        Me.txbAddBarcodeValue.Location = New System.Drawing.Point(468, 92)
        Me.txbAddBarcodeValue.Size = New System.Drawing.Size(200, 20)
        Me.txbAddBarcodeFaktor.Location = New System.Drawing.Point(698, 92)
        Me.txbAddBarcodeFaktor.Size = New System.Drawing.Size(200, 20)
        Me.lblAddBarcode1.Location = New System.Drawing.Point(8, 120)
        Me.lblAddBarcode1.AutoSize = True
        Me.ddlAddBarcodeBarcodeType.Location = New System.Drawing.Point(238, 120)
        Me.ddlAddBarcodeBarcodeType.Size = New System.Drawing.Size(200, 21)
        Me.chbAddBarcode.Location = New System.Drawing.Point(468, 120)
        Me.chbAddBarcode.AutoSize = True
        Me.lblBarcodeDateiname.Location = New System.Drawing.Point(698, 120)
        Me.lblBarcodeDateiname.AutoSize = True
        Me.ddlBC1Typ.Location = New System.Drawing.Point(8, 148)
        Me.ddlBC1Typ.Size = New System.Drawing.Size(200, 21)
        Me.chbBC1.Location = New System.Drawing.Point(238, 148)
        Me.chbBC1.AutoSize = True
        Me.lblDemotage.Location = New System.Drawing.Point(8, 148)
        Me.lblDemotage.AutoSize = True
        Me.balken5.Location = New System.Drawing.Point(55, 5)
        Me.balken5.Size = New System.Drawing.Size(4, 48)
        Me.balken5.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.balken4.Location = New System.Drawing.Point(55, 161)
        Me.balken4.Size = New System.Drawing.Size(4, 48)
        Me.balken4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.balken3.Location = New System.Drawing.Point(55, 109)
        Me.balken3.Size = New System.Drawing.Size(4, 48)
        Me.balken3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.balken8.Location = New System.Drawing.Point(55, 213)
        Me.balken8.Size = New System.Drawing.Size(4, 48)
        Me.balken8.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.balken2.Location = New System.Drawing.Point(55, 57)
        Me.balken2.Size = New System.Drawing.Size(4, 48)
        Me.balken2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.balken1.Location = New System.Drawing.Point(55, 5)
        Me.balken1.Size = New System.Drawing.Size(4, 48)
        Me.balken1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.balken6.Location = New System.Drawing.Point(55, 5)
        Me.balken6.Size = New System.Drawing.Size(4, 48)
        Me.balken6.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.balken9.Location = New System.Drawing.Point(55, 109)
        Me.balken9.Size = New System.Drawing.Size(4, 48)
        Me.balken9.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken9.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBarcodesplit3.Location = New System.Drawing.Point(468, 148)
        Me.lblBarcodesplit3.AutoSize = True
        Me.ddlBarcodereadSensitivity.Location = New System.Drawing.Point(698, 148)
        Me.ddlBarcodereadSensitivity.Size = New System.Drawing.Size(200, 21)
        Me.balken10.Location = New System.Drawing.Point(55, 161)
        Me.balken10.Size = New System.Drawing.Size(4, 48)
        Me.balken10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox10.Location = New System.Drawing.Point(5, 161)
        Me.PictureBox10.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox10.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox10.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSAP.Location = New System.Drawing.Point(65, 0)
        Me.pnlSAP.Size = New System.Drawing.Size(954, 656)
        Me.pnlSAP.AutoScroll = True
        Me.chbSAPExport.Location = New System.Drawing.Point(8, 8)
        Me.chbSAPExport.AutoSize = True
        Me.pnlMetadaten.Location = New System.Drawing.Point(65, 0)
        Me.pnlMetadaten.Size = New System.Drawing.Size(954, 656)
        Me.pnlMetadaten.AutoScroll = True
        Me.chbMetafileStorePathLikeFile.Location = New System.Drawing.Point(8, 8)
        Me.chbMetafileStorePathLikeFile.AutoSize = True
        Me.txbMetafileStorePath.Location = New System.Drawing.Point(238, 8)
        Me.txbMetafileStorePath.Size = New System.Drawing.Size(200, 20)
        Me.llbExampleTXT.Location = New System.Drawing.Point(468, 8)
        Me.llbExampleTXT.AutoSize = True
        Me.llbExampleXML.Location = New System.Drawing.Point(698, 8)
        Me.llbExampleXML.AutoSize = True
        Me.txbMetafileNameExtension.Location = New System.Drawing.Point(8, 36)
        Me.txbMetafileNameExtension.Size = New System.Drawing.Size(200, 20)
        Me.llbMetadatei1.Location = New System.Drawing.Point(238, 36)
        Me.llbMetadatei1.AutoSize = True
        Me.ddlMetaFileTextVariables.Location = New System.Drawing.Point(468, 36)
        Me.ddlMetaFileTextVariables.Size = New System.Drawing.Size(200, 21)
        Me.txbMetafileText.Location = New System.Drawing.Point(698, 36)
        Me.txbMetafileText.Size = New System.Drawing.Size(200, 20)
        Me.chbCreateMetafile.Location = New System.Drawing.Point(8, 64)
        Me.chbCreateMetafile.AutoSize = True
        Me.balken11.Location = New System.Drawing.Point(55, 213)
        Me.balken11.Size = New System.Drawing.Size(4, 48)
        Me.balken11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox11.Location = New System.Drawing.Point(5, 213)
        Me.PictureBox11.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox11.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox11.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txbScanlogPfad.Location = New System.Drawing.Point(238, 64)
        Me.txbScanlogPfad.Size = New System.Drawing.Size(200, 20)
        Me.llbScanlog1.Location = New System.Drawing.Point(468, 64)
        Me.llbScanlog1.AutoSize = True
        Me.ddlScanlogVariables.Location = New System.Drawing.Point(698, 64)
        Me.ddlScanlogVariables.Size = New System.Drawing.Size(200, 21)
        Me.chbScanlog.Location = New System.Drawing.Point(8, 92)
        Me.chbScanlog.AutoSize = True
        Me.txbScanlogVariables.Location = New System.Drawing.Point(238, 92)
        Me.txbScanlogVariables.Size = New System.Drawing.Size(200, 20)
        Me.btnBackupSelectPath.Location = New System.Drawing.Point(468, 92)
        Me.btnBackupSelectPath.Size = New System.Drawing.Size(100, 23)
        Me.txbBackup.Location = New System.Drawing.Point(698, 92)
        Me.txbBackup.Size = New System.Drawing.Size(200, 20)
        Me.lblBackup1.Location = New System.Drawing.Point(8, 120)
        Me.lblBackup1.AutoSize = True
        Me.chbBackup.Location = New System.Drawing.Point(238, 120)
        Me.chbBackup.AutoSize = True
        Me.lblBackup2.Location = New System.Drawing.Point(468, 120)
        Me.lblBackup2.AutoSize = True
        Me.btnScanlog.Location = New System.Drawing.Point(698, 120)
        Me.btnScanlog.Size = New System.Drawing.Size(100, 23)
        Me.txbScanlogFilename.Location = New System.Drawing.Point(8, 148)
        Me.txbScanlogFilename.Size = New System.Drawing.Size(200, 20)
        Me.llbScanlog2.Location = New System.Drawing.Point(238, 148)
        Me.llbScanlog2.AutoSize = True
        Me.lblScanlog3.Location = New System.Drawing.Point(468, 148)
        Me.lblScanlog3.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(698, 148)
        Me.Label8.AutoSize = True
        Me.lblMainCounterDigitsExample.Location = New System.Drawing.Point(8, 176)
        Me.lblMainCounterDigitsExample.AutoSize = True
        Me.lblFolderCounterDigitsExample.Location = New System.Drawing.Point(238, 176)
        Me.lblFolderCounterDigitsExample.AutoSize = True
        Me.Label54.Location = New System.Drawing.Point(468, 176)
        Me.Label54.AutoSize = True
        Me.Label53.Location = New System.Drawing.Point(698, 176)
        Me.Label53.AutoSize = True
        Me.Label50.Location = New System.Drawing.Point(8, 204)
        Me.Label50.AutoSize = True
        Me.Label49.Location = New System.Drawing.Point(238, 204)
        Me.Label49.AutoSize = True
        Me.txbTotalpageCounterDigits.Location = New System.Drawing.Point(468, 204)
        Me.txbTotalpageCounterDigits.Size = New System.Drawing.Size(200, 20)
        Me.Label39.Location = New System.Drawing.Point(698, 204)
        Me.Label39.AutoSize = True
        Me.txbMainCounterDigits.Location = New System.Drawing.Point(8, 232)
        Me.txbMainCounterDigits.Size = New System.Drawing.Size(200, 20)
        Me.Label24.Location = New System.Drawing.Point(238, 232)
        Me.Label24.AutoSize = True
        Me.txbFolderCounterDigits.Location = New System.Drawing.Point(468, 232)
        Me.txbFolderCounterDigits.Size = New System.Drawing.Size(200, 20)
        Me.Label22.Location = New System.Drawing.Point(698, 232)
        Me.Label22.AutoSize = True
        Me.btnSetFolderCounterValue.Location = New System.Drawing.Point(8, 260)
        Me.btnSetFolderCounterValue.Size = New System.Drawing.Size(100, 23)
        Me.ddlMetaFileStoreVariables.Location = New System.Drawing.Point(238, 260)
        Me.ddlMetaFileStoreVariables.Size = New System.Drawing.Size(200, 21)
        Me.txbBC7Value.Location = New System.Drawing.Point(468, 260)
        Me.txbBC7Value.Size = New System.Drawing.Size(200, 20)
        Me.ddlBC7Typ.Location = New System.Drawing.Point(698, 260)
        Me.ddlBC7Typ.Size = New System.Drawing.Size(200, 21)
        Me.chbBC7.Location = New System.Drawing.Point(8, 288)
        Me.chbBC7.AutoSize = True
        Me.txbBC6Value.Location = New System.Drawing.Point(238, 288)
        Me.txbBC6Value.Size = New System.Drawing.Size(200, 20)
        Me.ddlBC6Typ.Location = New System.Drawing.Point(468, 288)
        Me.ddlBC6Typ.Size = New System.Drawing.Size(200, 21)
        Me.chbBC6.Location = New System.Drawing.Point(698, 288)
        Me.chbBC6.AutoSize = True
        Me.txbBC5Value.Location = New System.Drawing.Point(8, 316)
        Me.txbBC5Value.Size = New System.Drawing.Size(200, 20)
        Me.ddlBC5Typ.Location = New System.Drawing.Point(238, 316)
        Me.ddlBC5Typ.Size = New System.Drawing.Size(200, 21)
        Me.chbBC5.Location = New System.Drawing.Point(468, 316)
        Me.chbBC5.AutoSize = True
        Me.txbBC4Value.Location = New System.Drawing.Point(698, 316)
        Me.txbBC4Value.Size = New System.Drawing.Size(200, 20)
        Me.ddlBC4Typ.Location = New System.Drawing.Point(8, 344)
        Me.ddlBC4Typ.Size = New System.Drawing.Size(200, 21)
        Me.chbBC4.Location = New System.Drawing.Point(238, 344)
        Me.chbBC4.AutoSize = True
        Me.txbBC3Value.Location = New System.Drawing.Point(468, 344)
        Me.txbBC3Value.Size = New System.Drawing.Size(200, 20)
        Me.ddlBC3Typ.Location = New System.Drawing.Point(698, 344)
        Me.ddlBC3Typ.Size = New System.Drawing.Size(200, 21)
        Me.chbBC3.Location = New System.Drawing.Point(8, 372)
        Me.chbBC3.AutoSize = True
        Me.txbBC2Value.Location = New System.Drawing.Point(238, 372)
        Me.txbBC2Value.Size = New System.Drawing.Size(200, 20)
        Me.ddlBC2Typ.Location = New System.Drawing.Point(468, 372)
        Me.ddlBC2Typ.Size = New System.Drawing.Size(200, 21)
        Me.chbBC2.Location = New System.Drawing.Point(698, 372)
        Me.chbBC2.AutoSize = True
        Me.Label67.Location = New System.Drawing.Point(8, 400)
        Me.Label67.AutoSize = True
        Me.txbBC1Value.Location = New System.Drawing.Point(238, 400)
        Me.txbBC1Value.Size = New System.Drawing.Size(200, 20)
        Me.Label66.Location = New System.Drawing.Point(468, 400)
        Me.Label66.AutoSize = True
        Me.Label80.Location = New System.Drawing.Point(698, 400)
        Me.Label80.AutoSize = True
        Me.Label79.Location = New System.Drawing.Point(8, 428)
        Me.Label79.AutoSize = True
        Me.Label78.Location = New System.Drawing.Point(238, 428)
        Me.Label78.AutoSize = True
        Me.Label77.Location = New System.Drawing.Point(468, 428)
        Me.Label77.AutoSize = True
        Me.Label76.Location = New System.Drawing.Point(698, 428)
        Me.Label76.AutoSize = True
        Me.Label75.Location = New System.Drawing.Point(8, 456)
        Me.Label75.AutoSize = True
        Me.Label74.Location = New System.Drawing.Point(238, 456)
        Me.Label74.AutoSize = True
        Me.Label73.Location = New System.Drawing.Point(468, 456)
        Me.Label73.AutoSize = True
        Me.Label72.Location = New System.Drawing.Point(698, 456)
        Me.Label72.AutoSize = True
        Me.Label71.Location = New System.Drawing.Point(8, 484)
        Me.Label71.AutoSize = True
        Me.Label70.Location = New System.Drawing.Point(238, 484)
        Me.Label70.AutoSize = True
        Me.Label69.Location = New System.Drawing.Point(468, 484)
        Me.Label69.AutoSize = True
        Me.Label68.Location = New System.Drawing.Point(698, 484)
        Me.Label68.AutoSize = True
        Me.Label85.Location = New System.Drawing.Point(8, 512)
        Me.Label85.AutoSize = True
        Me.pnlEmail.Location = New System.Drawing.Point(65, 0)
        Me.pnlEmail.Size = New System.Drawing.Size(954, 656)
        Me.pnlEmail.AutoScroll = True
        Me.Label81.Location = New System.Drawing.Point(8, 8)
        Me.Label81.AutoSize = True
        Me.txbEmailCC.Location = New System.Drawing.Point(238, 8)
        Me.txbEmailCC.Size = New System.Drawing.Size(200, 20)
        Me.Label82.Location = New System.Drawing.Point(468, 8)
        Me.Label82.AutoSize = True
        Me.txbEmailAn.Location = New System.Drawing.Point(698, 8)
        Me.txbEmailAn.Size = New System.Drawing.Size(200, 20)
        Me.Label83.Location = New System.Drawing.Point(8, 36)
        Me.Label83.AutoSize = True
        Me.ddlVariablesEmailBetreff.Location = New System.Drawing.Point(238, 36)
        Me.ddlVariablesEmailBetreff.Size = New System.Drawing.Size(200, 21)
        Me.chbEmail.Location = New System.Drawing.Point(468, 36)
        Me.chbEmail.AutoSize = True
        Me.txbEmailVon.Location = New System.Drawing.Point(698, 36)
        Me.txbEmailVon.Size = New System.Drawing.Size(200, 20)
        Me.chbEmailAttachment.Location = New System.Drawing.Point(8, 64)
        Me.chbEmailAttachment.AutoSize = True
        Me.llbEmailExample.Location = New System.Drawing.Point(238, 64)
        Me.llbEmailExample.AutoSize = True
        Me.ddlVariablesEmailBody.Location = New System.Drawing.Point(468, 64)
        Me.ddlVariablesEmailBody.Size = New System.Drawing.Size(200, 21)
        Me.txbEmailBody.Location = New System.Drawing.Point(698, 64)
        Me.txbEmailBody.Size = New System.Drawing.Size(200, 20)
        Me.Balken13.Location = New System.Drawing.Point(55, 317)
        Me.Balken13.Size = New System.Drawing.Size(4, 48)
        Me.Balken13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Balken13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox13.Location = New System.Drawing.Point(5, 317)
        Me.PictureBox13.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox13.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox13.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txbEmailBetreff.Location = New System.Drawing.Point(8, 92)
        Me.txbEmailBetreff.Size = New System.Drawing.Size(200, 20)
        Me.Label89.Location = New System.Drawing.Point(238, 92)
        Me.Label89.AutoSize = True
        Me.txbEmailBCC.Location = New System.Drawing.Point(468, 92)
        Me.txbEmailBCC.Size = New System.Drawing.Size(200, 20)
        Me.Label88.Location = New System.Drawing.Point(698, 92)
        Me.Label88.AutoSize = True
        Me.Label87.Location = New System.Drawing.Point(8, 120)
        Me.Label87.AutoSize = True
        Me.Label86.Location = New System.Drawing.Point(238, 120)
        Me.Label86.AutoSize = True
        Me.ddlVariablesEmailVon.Location = New System.Drawing.Point(468, 120)
        Me.ddlVariablesEmailVon.Size = New System.Drawing.Size(200, 21)
        Me.ddlVariablesEmailAn.Location = New System.Drawing.Point(698, 120)
        Me.ddlVariablesEmailAn.Size = New System.Drawing.Size(200, 21)
        Me.ddlVariablesEmailCC.Location = New System.Drawing.Point(8, 148)
        Me.ddlVariablesEmailCC.Size = New System.Drawing.Size(200, 21)
        Me.ddlVariablesEmailBCC.Location = New System.Drawing.Point(238, 148)
        Me.ddlVariablesEmailBCC.Size = New System.Drawing.Size(200, 21)
        Me.pnlPrint.Location = New System.Drawing.Point(65, 0)
        Me.pnlPrint.Size = New System.Drawing.Size(954, 656)
        Me.pnlPrint.AutoScroll = True
        Me.chbPrintDuplex.Location = New System.Drawing.Point(8, 8)
        Me.chbPrintDuplex.AutoSize = True
        Me.chbPrintColor.Location = New System.Drawing.Point(238, 8)
        Me.chbPrintColor.AutoSize = True
        Me.ddlPrinter.Location = New System.Drawing.Point(468, 8)
        Me.ddlPrinter.Size = New System.Drawing.Size(200, 21)
        Me.Label90.Location = New System.Drawing.Point(698, 8)
        Me.Label90.AutoSize = True
        Me.Label91.Location = New System.Drawing.Point(8, 36)
        Me.Label91.AutoSize = True
        Me.Label92.Location = New System.Drawing.Point(238, 36)
        Me.Label92.AutoSize = True
        Me.Label93.Location = New System.Drawing.Point(468, 36)
        Me.Label93.AutoSize = True
        Me.Label94.Location = New System.Drawing.Point(698, 36)
        Me.Label94.AutoSize = True
        Me.chbPrint.Location = New System.Drawing.Point(8, 64)
        Me.chbPrint.AutoSize = True
        Me.txbPrintCopies.Location = New System.Drawing.Point(238, 64)
        Me.txbPrintCopies.Size = New System.Drawing.Size(200, 20)
        Me.balken12.Location = New System.Drawing.Point(55, 369)
        Me.balken12.Size = New System.Drawing.Size(4, 48)
        Me.balken12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox14.Location = New System.Drawing.Point(5, 369)
        Me.PictureBox14.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox14.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox14.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label84.Location = New System.Drawing.Point(468, 64)
        Me.Label84.AutoSize = True
        Me.ddlPrintDuplexAusrichtung.Location = New System.Drawing.Point(698, 64)
        Me.ddlPrintDuplexAusrichtung.Size = New System.Drawing.Size(200, 21)
        Me.chbPrintAllPages.Location = New System.Drawing.Point(8, 92)
        Me.chbPrintAllPages.AutoSize = True
        Me.Label97.Location = New System.Drawing.Point(238, 92)
        Me.Label97.AutoSize = True
        Me.Label96.Location = New System.Drawing.Point(468, 92)
        Me.Label96.AutoSize = True
        Me.txbPrintToPage.Location = New System.Drawing.Point(698, 92)
        Me.txbPrintToPage.Size = New System.Drawing.Size(200, 20)
        Me.Label95.Location = New System.Drawing.Point(8, 120)
        Me.Label95.AutoSize = True
        Me.txbPrintFromPage.Location = New System.Drawing.Point(238, 120)
        Me.txbPrintFromPage.Size = New System.Drawing.Size(200, 20)
        Me.Label118.Location = New System.Drawing.Point(468, 120)
        Me.Label118.AutoSize = True
        Me.Label117.Location = New System.Drawing.Point(698, 120)
        Me.Label117.AutoSize = True
        Me.Label116.Location = New System.Drawing.Point(8, 148)
        Me.Label116.AutoSize = True
        Me.Label115.Location = New System.Drawing.Point(238, 148)
        Me.Label115.AutoSize = True
        Me.Label113.Location = New System.Drawing.Point(468, 148)
        Me.Label113.AutoSize = True
        Me.Label112.Location = New System.Drawing.Point(698, 148)
        Me.Label112.AutoSize = True
        Me.Label103.Location = New System.Drawing.Point(8, 176)
        Me.Label103.AutoSize = True
        Me.Label100.Location = New System.Drawing.Point(238, 176)
        Me.Label100.AutoSize = True
        Me.Label46.Location = New System.Drawing.Point(468, 176)
        Me.Label46.AutoSize = True
        Me.Label42.Location = New System.Drawing.Point(698, 176)
        Me.Label42.AutoSize = True
        Me.Label102.Location = New System.Drawing.Point(8, 204)
        Me.Label102.AutoSize = True
        Me.chbBC7Hold.Location = New System.Drawing.Point(238, 204)
        Me.chbBC7Hold.AutoSize = True
        Me.chbBC6Hold.Location = New System.Drawing.Point(468, 204)
        Me.chbBC6Hold.AutoSize = True
        Me.chbBC5Hold.Location = New System.Drawing.Point(698, 204)
        Me.chbBC5Hold.AutoSize = True
        Me.chbBC4Hold.Location = New System.Drawing.Point(8, 232)
        Me.chbBC4Hold.AutoSize = True
        Me.chbBC3Hold.Location = New System.Drawing.Point(238, 232)
        Me.chbBC3Hold.AutoSize = True
        Me.chbBC2Hold.Location = New System.Drawing.Point(468, 232)
        Me.chbBC2Hold.AutoSize = True
        Me.Label124.Location = New System.Drawing.Point(698, 232)
        Me.Label124.AutoSize = True
        Me.chbBC1Hold.Location = New System.Drawing.Point(8, 260)
        Me.chbBC1Hold.AutoSize = True
        Me.ddlPrintCopies.Location = New System.Drawing.Point(238, 260)
        Me.ddlPrintCopies.Size = New System.Drawing.Size(200, 21)
        Me.chbPrintAutorotate.Location = New System.Drawing.Point(468, 260)
        Me.chbPrintAutorotate.AutoSize = True
        Me.Label126.Location = New System.Drawing.Point(698, 260)
        Me.Label126.AutoSize = True
        Me.ddlPrinter5.Location = New System.Drawing.Point(8, 288)
        Me.ddlPrinter5.Size = New System.Drawing.Size(200, 21)
        Me.ddlPrinter4.Location = New System.Drawing.Point(238, 288)
        Me.ddlPrinter4.Size = New System.Drawing.Size(200, 21)
        Me.ddlPrinter3.Location = New System.Drawing.Point(468, 288)
        Me.ddlPrinter3.Size = New System.Drawing.Size(200, 21)
        Me.ddlPrinter2.Location = New System.Drawing.Point(698, 288)
        Me.ddlPrinter2.Size = New System.Drawing.Size(200, 21)
        Me.chbMorePrinters.Location = New System.Drawing.Point(8, 316)
        Me.chbMorePrinters.AutoSize = True
        Me.rdbFileExistInsertBeforeFirst.Location = New System.Drawing.Point(238, 316)
        Me.rdbFileExistInsertBeforeFirst.AutoSize = True
        Me.rdbFileExistInsertAfterLast.Location = New System.Drawing.Point(468, 316)
        Me.rdbFileExistInsertAfterLast.AutoSize = True
        Me.rdbFileExistCreateNewFile.Location = New System.Drawing.Point(698, 316)
        Me.rdbFileExistCreateNewFile.AutoSize = True
        Me.rdbFileExistOverwrite.Location = New System.Drawing.Point(8, 344)
        Me.rdbFileExistOverwrite.AutoSize = True
        Me.Label127.Location = New System.Drawing.Point(238, 344)
        Me.Label127.AutoSize = True
        Me.chbPageCountFinalPDF.Location = New System.Drawing.Point(468, 344)
        Me.chbPageCountFinalPDF.AutoSize = True
        Me.lblAddBarcode5.Location = New System.Drawing.Point(698, 344)
        Me.lblAddBarcode5.AutoSize = True
        Me.lblAddBarcode4.Location = New System.Drawing.Point(8, 372)
        Me.lblAddBarcode4.AutoSize = True
        Me.lblAddBarcode3.Location = New System.Drawing.Point(238, 372)
        Me.lblAddBarcode3.AutoSize = True
        Me.lblAddBarcode2.Location = New System.Drawing.Point(468, 372)
        Me.lblAddBarcode2.AutoSize = True
        Me.btnSetChosenFolderStorePath.Location = New System.Drawing.Point(698, 372)
        Me.btnSetChosenFolderStorePath.Size = New System.Drawing.Size(100, 23)
        Me.lblAttentionOutputFormat.Location = New System.Drawing.Point(8, 400)
        Me.lblAttentionOutputFormat.AutoSize = True
        Me.btnStoreFileSecondLocation.Location = New System.Drawing.Point(238, 400)
        Me.btnStoreFileSecondLocation.Size = New System.Drawing.Size(100, 23)
        Me.txbStoreFileSecondLocation.Location = New System.Drawing.Point(468, 400)
        Me.txbStoreFileSecondLocation.Size = New System.Drawing.Size(200, 20)
        Me.Label128.Location = New System.Drawing.Point(698, 400)
        Me.Label128.AutoSize = True
        Me.btnDeleteStoreSecondFile.Location = New System.Drawing.Point(8, 428)
        Me.btnDeleteStoreSecondFile.Size = New System.Drawing.Size(100, 23)
        Me.balken16.Location = New System.Drawing.Point(55, 57)
        Me.balken16.Size = New System.Drawing.Size(4, 48)
        Me.balken16.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox16.Location = New System.Drawing.Point(5, 57)
        Me.PictureBox16.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox16.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox16.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlInputFolder.Location = New System.Drawing.Point(65, 0)
        Me.pnlInputFolder.Size = New System.Drawing.Size(954, 430)
        Me.pnlInputFolder.AutoScroll = True
        Me.Label119.Location = New System.Drawing.Point(8, 8)
        Me.Label119.AutoSize = True
        Me.pnlInputMail.Location = New System.Drawing.Point(65, 0)
        Me.pnlInputMail.Size = New System.Drawing.Size(954, 430)
        Me.pnlInputMail.AutoScroll = True
        Me.balken17.Location = New System.Drawing.Point(8, 8)
        Me.balken17.Size = New System.Drawing.Size(48, 48)
        Me.balken17.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox17.Location = New System.Drawing.Point(5, 57)
        Me.PictureBox17.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox17.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox17.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chbOcrActive.Location = New System.Drawing.Point(238, 8)
        Me.chbOcrActive.AutoSize = True
        Me.chbDeleteProcessedFileAfterPrint.Location = New System.Drawing.Point(468, 8)
        Me.chbDeleteProcessedFileAfterPrint.AutoSize = True
        Me.chbDeleteProcessedFileAfterMail.Location = New System.Drawing.Point(698, 8)
        Me.chbDeleteProcessedFileAfterMail.AutoSize = True
        Me.chbDeleteEmptyPageIf1Page.Location = New System.Drawing.Point(8, 36)
        Me.chbDeleteEmptyPageIf1Page.AutoSize = True
        Me.TabControl1.Location = New System.Drawing.Point(8, 44)
        Me.TabControl1.Size = New System.Drawing.Size(938, 242)
        Me.TabPage1.AutoScroll = True
        Me.ddlStampVariables.Location = New System.Drawing.Point(8, 8)
        Me.ddlStampVariables.Size = New System.Drawing.Size(200, 21)
        Me.Label21.Location = New System.Drawing.Point(238, 8)
        Me.Label21.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(468, 8)
        Me.Label20.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(698, 8)
        Me.Label19.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(8, 36)
        Me.Label18.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(238, 36)
        Me.Label17.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(468, 36)
        Me.Label16.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(698, 36)
        Me.Label15.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(8, 64)
        Me.Label14.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(238, 64)
        Me.Label13.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(468, 64)
        Me.Label12.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(698, 64)
        Me.Label11.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 92)
        Me.Label10.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(238, 92)
        Me.Label9.AutoSize = True
        Me.txbTextfieldHigh.Location = New System.Drawing.Point(468, 92)
        Me.txbTextfieldHigh.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldWidth.Location = New System.Drawing.Point(698, 92)
        Me.txbTextfieldWidth.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldDistanceLeft.Location = New System.Drawing.Point(8, 120)
        Me.txbTextfieldDistanceLeft.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldDistanceBottom.Location = New System.Drawing.Point(238, 120)
        Me.txbTextfieldDistanceBottom.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldBackgroundColor.Location = New System.Drawing.Point(468, 120)
        Me.txbTextfieldBackgroundColor.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldBorderColor.Location = New System.Drawing.Point(698, 120)
        Me.txbTextfieldBorderColor.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldFontColor.Location = New System.Drawing.Point(8, 148)
        Me.txbTextfieldFontColor.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldFontsize.Location = New System.Drawing.Point(238, 148)
        Me.txbTextfieldFontsize.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldText.Location = New System.Drawing.Point(468, 148)
        Me.txbTextfieldText.Size = New System.Drawing.Size(200, 20)
        Me.txbTextfieldName.Location = New System.Drawing.Point(698, 148)
        Me.txbTextfieldName.Size = New System.Drawing.Size(200, 20)
        Me.chbAddTextfield.Location = New System.Drawing.Point(8, 176)
        Me.chbAddTextfield.AutoSize = True
        Me.TabPage2.AutoScroll = True
        Me.chbFillIdentstempel.Location = New System.Drawing.Point(8, 8)
        Me.chbFillIdentstempel.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(238, 8)
        Me.Label23.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(468, 8)
        Me.Label25.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(698, 8)
        Me.Label26.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(8, 36)
        Me.Label27.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(238, 36)
        Me.Label28.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(468, 36)
        Me.Label31.AutoSize = True
        Me.txbIdentstempelRadius.Location = New System.Drawing.Point(698, 36)
        Me.txbIdentstempelRadius.Size = New System.Drawing.Size(200, 20)
        Me.txbIdentstempelDistanceLeft.Location = New System.Drawing.Point(8, 64)
        Me.txbIdentstempelDistanceLeft.Size = New System.Drawing.Size(200, 20)
        Me.txbIdentstempelDistnaceBottom.Location = New System.Drawing.Point(238, 64)
        Me.txbIdentstempelDistnaceBottom.Size = New System.Drawing.Size(200, 20)
        Me.txbIdentstempelLineColor.Location = New System.Drawing.Point(468, 64)
        Me.txbIdentstempelLineColor.Size = New System.Drawing.Size(200, 20)
        Me.chbAddIdenstempel.Location = New System.Drawing.Point(698, 64)
        Me.chbAddIdenstempel.AutoSize = True
        Me.TabPage3.AutoScroll = True
        Me.chbPageNumberingMax.Location = New System.Drawing.Point(8, 8)
        Me.chbPageNumberingMax.AutoSize = True
        Me.Label144.Location = New System.Drawing.Point(238, 8)
        Me.Label144.AutoSize = True
        Me.txbPageNumberingPost.Location = New System.Drawing.Point(468, 8)
        Me.txbPageNumberingPost.Size = New System.Drawing.Size(200, 20)
        Me.Label139.Location = New System.Drawing.Point(698, 8)
        Me.Label139.AutoSize = True
        Me.txbPageNumberingPre.Location = New System.Drawing.Point(8, 36)
        Me.txbPageNumberingPre.Size = New System.Drawing.Size(200, 20)
        Me.Label140.Location = New System.Drawing.Point(238, 36)
        Me.Label140.AutoSize = True
        Me.Label141.Location = New System.Drawing.Point(468, 36)
        Me.Label141.AutoSize = True
        Me.Label142.Location = New System.Drawing.Point(698, 36)
        Me.Label142.AutoSize = True
        Me.Label143.Location = New System.Drawing.Point(8, 64)
        Me.Label143.AutoSize = True
        Me.txbPageNumberingDistanceLeft.Location = New System.Drawing.Point(238, 64)
        Me.txbPageNumberingDistanceLeft.Size = New System.Drawing.Size(200, 20)
        Me.txbPageNumberingDistanceBottom.Location = New System.Drawing.Point(468, 64)
        Me.txbPageNumberingDistanceBottom.Size = New System.Drawing.Size(200, 20)
        Me.txbPageNumberingSize.Location = New System.Drawing.Point(698, 64)
        Me.txbPageNumberingSize.Size = New System.Drawing.Size(200, 20)
        Me.chbPageNumbering.Location = New System.Drawing.Point(8, 92)
        Me.chbPageNumbering.AutoSize = True
        Me.TabPage4.AutoScroll = True
        Me.Label150.Location = New System.Drawing.Point(8, 8)
        Me.Label150.AutoSize = True
        Me.Label149.Location = New System.Drawing.Point(238, 8)
        Me.Label149.AutoSize = True
        Me.txbImageStampFaktor.Location = New System.Drawing.Point(468, 8)
        Me.txbImageStampFaktor.Size = New System.Drawing.Size(200, 20)
        Me.Button1.Location = New System.Drawing.Point(698, 8)
        Me.Button1.Size = New System.Drawing.Size(100, 23)
        Me.Label145.Location = New System.Drawing.Point(8, 36)
        Me.Label145.AutoSize = True
        Me.Label146.Location = New System.Drawing.Point(238, 36)
        Me.Label146.AutoSize = True
        Me.Label147.Location = New System.Drawing.Point(468, 36)
        Me.Label147.AutoSize = True
        Me.Label148.Location = New System.Drawing.Point(698, 36)
        Me.Label148.AutoSize = True
        Me.txbImageStampDistanceLeft.Location = New System.Drawing.Point(8, 64)
        Me.txbImageStampDistanceLeft.Size = New System.Drawing.Size(200, 20)
        Me.txbImageStampDistanceBottom.Location = New System.Drawing.Point(238, 64)
        Me.txbImageStampDistanceBottom.Size = New System.Drawing.Size(200, 20)
        Me.txbImageStampFile.Location = New System.Drawing.Point(468, 64)
        Me.txbImageStampFile.Size = New System.Drawing.Size(200, 20)
        Me.chbImageStamp.Location = New System.Drawing.Point(698, 64)
        Me.chbImageStamp.AutoSize = True
        Me.chbAddImageStampEveryPage.Location = New System.Drawing.Point(8, 92)
        Me.chbAddImageStampEveryPage.AutoSize = True
        Me.lblEnt1.Location = New System.Drawing.Point(238, 92)
        Me.lblEnt1.AutoSize = True
        Me.Label155.Location = New System.Drawing.Point(468, 92)
        Me.Label155.AutoSize = True
        Me.Label154.Location = New System.Drawing.Point(698, 92)
        Me.Label154.AutoSize = True
        Me.txbMultiThreadsStartPages.Location = New System.Drawing.Point(8, 120)
        Me.txbMultiThreadsStartPages.Size = New System.Drawing.Size(200, 20)
        Me.Label153.Location = New System.Drawing.Point(238, 120)
        Me.Label153.AutoSize = True
        Me.Label152.Location = New System.Drawing.Point(468, 120)
        Me.Label152.AutoSize = True
        Me.Label151.Location = New System.Drawing.Point(698, 120)
        Me.Label151.AutoSize = True
        Me.ddlMaxThreads.Location = New System.Drawing.Point(8, 148)
        Me.ddlMaxThreads.Size = New System.Drawing.Size(200, 21)
        Me.chbBCOrdering.Location = New System.Drawing.Point(238, 148)
        Me.chbBCOrdering.AutoSize = True
        Me.TabControl2.Location = New System.Drawing.Point(8, 44)
        Me.TabControl2.Size = New System.Drawing.Size(938, 662)
        Me.TabPage5.AutoScroll = True
        Me.TabPage6.AutoScroll = True
        Me.TabPage7.AutoScroll = True
        Me.TabPage8.AutoScroll = True
        Me.Label159.Location = New System.Drawing.Point(8, 8)
        Me.Label159.AutoSize = True
        Me.txbOCRZone7RegExGroup.Location = New System.Drawing.Point(238, 8)
        Me.txbOCRZone7RegExGroup.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone7RegEx.Location = New System.Drawing.Point(468, 8)
        Me.txbOCRZone7RegEx.Size = New System.Drawing.Size(200, 20)
        Me.ddlOCRZone7Language.Location = New System.Drawing.Point(698, 8)
        Me.ddlOCRZone7Language.Size = New System.Drawing.Size(200, 21)
        Me.txbOCRZone7Coordinates.Location = New System.Drawing.Point(8, 36)
        Me.txbOCRZone7Coordinates.Size = New System.Drawing.Size(200, 20)
        Me.btnOCRZone7.Location = New System.Drawing.Point(238, 36)
        Me.btnOCRZone7.Size = New System.Drawing.Size(100, 23)
        Me.chbOCRZone7.Location = New System.Drawing.Point(468, 36)
        Me.chbOCRZone7.AutoSize = True
        Me.txbOCRZone6RegExGroup.Location = New System.Drawing.Point(698, 36)
        Me.txbOCRZone6RegExGroup.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone6RegEx.Location = New System.Drawing.Point(8, 64)
        Me.txbOCRZone6RegEx.Size = New System.Drawing.Size(200, 20)
        Me.ddlOCRZone6Language.Location = New System.Drawing.Point(238, 64)
        Me.ddlOCRZone6Language.Size = New System.Drawing.Size(200, 21)
        Me.txbOCRZone6Coordinates.Location = New System.Drawing.Point(468, 64)
        Me.txbOCRZone6Coordinates.Size = New System.Drawing.Size(200, 20)
        Me.btnOCRZone6.Location = New System.Drawing.Point(698, 64)
        Me.btnOCRZone6.Size = New System.Drawing.Size(100, 23)
        Me.chbOCRZone6.Location = New System.Drawing.Point(8, 92)
        Me.chbOCRZone6.AutoSize = True
        Me.txbOCRZone5RegExGroup.Location = New System.Drawing.Point(238, 92)
        Me.txbOCRZone5RegExGroup.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone5RegEx.Location = New System.Drawing.Point(468, 92)
        Me.txbOCRZone5RegEx.Size = New System.Drawing.Size(200, 20)
        Me.ddlOCRZone5Language.Location = New System.Drawing.Point(698, 92)
        Me.ddlOCRZone5Language.Size = New System.Drawing.Size(200, 21)
        Me.txbOCRZone5Coordinates.Location = New System.Drawing.Point(8, 120)
        Me.txbOCRZone5Coordinates.Size = New System.Drawing.Size(200, 20)
        Me.btnOCRZone5.Location = New System.Drawing.Point(238, 120)
        Me.btnOCRZone5.Size = New System.Drawing.Size(100, 23)
        Me.chbOCRZone5.Location = New System.Drawing.Point(468, 120)
        Me.chbOCRZone5.AutoSize = True
        Me.txbOCRZone4RegExGroup.Location = New System.Drawing.Point(698, 120)
        Me.txbOCRZone4RegExGroup.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone4RegEx.Location = New System.Drawing.Point(8, 148)
        Me.txbOCRZone4RegEx.Size = New System.Drawing.Size(200, 20)
        Me.ddlOCRZone4Language.Location = New System.Drawing.Point(238, 148)
        Me.ddlOCRZone4Language.Size = New System.Drawing.Size(200, 21)
        Me.txbOCRZone4Coordinates.Location = New System.Drawing.Point(468, 148)
        Me.txbOCRZone4Coordinates.Size = New System.Drawing.Size(200, 20)
        Me.btnOCRZone4.Location = New System.Drawing.Point(698, 148)
        Me.btnOCRZone4.Size = New System.Drawing.Size(100, 23)
        Me.chbOCRZone4.Location = New System.Drawing.Point(8, 176)
        Me.chbOCRZone4.AutoSize = True
        Me.txbOCRZone3RegExGroup.Location = New System.Drawing.Point(238, 176)
        Me.txbOCRZone3RegExGroup.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone3RegEx.Location = New System.Drawing.Point(468, 176)
        Me.txbOCRZone3RegEx.Size = New System.Drawing.Size(200, 20)
        Me.ddlOCRZone3Language.Location = New System.Drawing.Point(698, 176)
        Me.ddlOCRZone3Language.Size = New System.Drawing.Size(200, 21)
        Me.txbOCRZone3Coordinates.Location = New System.Drawing.Point(8, 204)
        Me.txbOCRZone3Coordinates.Size = New System.Drawing.Size(200, 20)
        Me.btnOCRZone3.Location = New System.Drawing.Point(238, 204)
        Me.btnOCRZone3.Size = New System.Drawing.Size(100, 23)
        Me.chbOCRZone3.Location = New System.Drawing.Point(468, 204)
        Me.chbOCRZone3.AutoSize = True
        Me.txbOCRZone2RegExGroup.Location = New System.Drawing.Point(698, 204)
        Me.txbOCRZone2RegExGroup.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone2RegEx.Location = New System.Drawing.Point(8, 232)
        Me.txbOCRZone2RegEx.Size = New System.Drawing.Size(200, 20)
        Me.ddlOCRZone2Language.Location = New System.Drawing.Point(238, 232)
        Me.ddlOCRZone2Language.Size = New System.Drawing.Size(200, 21)
        Me.txbOCRZone2Coordinates.Location = New System.Drawing.Point(468, 232)
        Me.txbOCRZone2Coordinates.Size = New System.Drawing.Size(200, 20)
        Me.btnOCRZone2.Location = New System.Drawing.Point(698, 232)
        Me.btnOCRZone2.Size = New System.Drawing.Size(100, 23)
        Me.chbOCRZone2.Location = New System.Drawing.Point(8, 260)
        Me.chbOCRZone2.AutoSize = True
        Me.Label163.Location = New System.Drawing.Point(238, 260)
        Me.Label163.AutoSize = True
        Me.Label162.Location = New System.Drawing.Point(468, 260)
        Me.Label162.AutoSize = True
        Me.Label161.Location = New System.Drawing.Point(698, 260)
        Me.Label161.AutoSize = True
        Me.txbOCRZone1RegExGroup.Location = New System.Drawing.Point(8, 288)
        Me.txbOCRZone1RegExGroup.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone1RegEx.Location = New System.Drawing.Point(238, 288)
        Me.txbOCRZone1RegEx.Size = New System.Drawing.Size(200, 20)
        Me.ddlOCRZone1Language.Location = New System.Drawing.Point(468, 288)
        Me.ddlOCRZone1Language.Size = New System.Drawing.Size(200, 21)
        Me.txbOCRZone1Coordinates.Location = New System.Drawing.Point(698, 288)
        Me.txbOCRZone1Coordinates.Size = New System.Drawing.Size(200, 20)
        Me.btnOCRZone1.Location = New System.Drawing.Point(8, 316)
        Me.btnOCRZone1.Size = New System.Drawing.Size(100, 23)
        Me.Label160.Location = New System.Drawing.Point(238, 316)
        Me.Label160.AutoSize = True
        Me.chbOCRZone1.Location = New System.Drawing.Point(468, 316)
        Me.chbOCRZone1.AutoSize = True
        Me.btnOCRZoneShowZones.Location = New System.Drawing.Point(698, 316)
        Me.btnOCRZoneShowZones.Size = New System.Drawing.Size(100, 23)
        Me.PictureBox15.Location = New System.Drawing.Point(5, 369)
        Me.PictureBox15.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox15.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.llbRegexDocu.Location = New System.Drawing.Point(8, 344)
        Me.llbRegexDocu.AutoSize = True
        Me.Label122.Location = New System.Drawing.Point(238, 344)
        Me.Label122.AutoSize = True
        Me.llbRegexTester.Location = New System.Drawing.Point(468, 344)
        Me.llbRegexTester.AutoSize = True
        Me.txbRegexPattern7.Location = New System.Drawing.Point(698, 344)
        Me.txbRegexPattern7.Size = New System.Drawing.Size(200, 20)
        Me.txbRegexPattern6.Location = New System.Drawing.Point(8, 372)
        Me.txbRegexPattern6.Size = New System.Drawing.Size(200, 20)
        Me.txbRegexPattern5.Location = New System.Drawing.Point(238, 372)
        Me.txbRegexPattern5.Size = New System.Drawing.Size(200, 20)
        Me.txbRegexPattern4.Location = New System.Drawing.Point(468, 372)
        Me.txbRegexPattern4.Size = New System.Drawing.Size(200, 20)
        Me.txbRegexPattern3.Location = New System.Drawing.Point(698, 372)
        Me.txbRegexPattern3.Size = New System.Drawing.Size(200, 20)
        Me.txbRegexPattern2.Location = New System.Drawing.Point(8, 400)
        Me.txbRegexPattern2.Size = New System.Drawing.Size(200, 20)
        Me.txbRegexPattern1.Location = New System.Drawing.Point(238, 400)
        Me.txbRegexPattern1.Size = New System.Drawing.Size(200, 20)
        Me.lbl7.Location = New System.Drawing.Point(468, 400)
        Me.lbl7.AutoSize = True
        Me.lbl6.Location = New System.Drawing.Point(698, 400)
        Me.lbl6.AutoSize = True
        Me.lbl5.Location = New System.Drawing.Point(8, 428)
        Me.lbl5.AutoSize = True
        Me.lbl4.Location = New System.Drawing.Point(238, 428)
        Me.lbl4.AutoSize = True
        Me.lbl3.Location = New System.Drawing.Point(468, 428)
        Me.lbl3.AutoSize = True
        Me.lbl2.Location = New System.Drawing.Point(698, 428)
        Me.lbl2.AutoSize = True
        Me.Label104.Location = New System.Drawing.Point(8, 456)
        Me.Label104.AutoSize = True
        Me.Label105.Location = New System.Drawing.Point(238, 456)
        Me.Label105.AutoSize = True
        Me.Label106.Location = New System.Drawing.Point(468, 456)
        Me.Label106.AutoSize = True
        Me.Label107.Location = New System.Drawing.Point(698, 456)
        Me.Label107.AutoSize = True
        Me.Label108.Location = New System.Drawing.Point(8, 484)
        Me.Label108.AutoSize = True
        Me.Label109.Location = New System.Drawing.Point(238, 484)
        Me.Label109.AutoSize = True
        Me.Label110.Location = New System.Drawing.Point(468, 484)
        Me.Label110.AutoSize = True
        Me.txbRegexGroup7.Location = New System.Drawing.Point(698, 484)
        Me.txbRegexGroup7.Size = New System.Drawing.Size(200, 20)
        Me.chbRegex7.Location = New System.Drawing.Point(8, 512)
        Me.chbRegex7.AutoSize = True
        Me.txbRegexGroup6.Location = New System.Drawing.Point(238, 512)
        Me.txbRegexGroup6.Size = New System.Drawing.Size(200, 20)
        Me.chbRegex6.Location = New System.Drawing.Point(468, 512)
        Me.chbRegex6.AutoSize = True
        Me.txbRegexGroup5.Location = New System.Drawing.Point(698, 512)
        Me.txbRegexGroup5.Size = New System.Drawing.Size(200, 20)
        Me.chbRegex5.Location = New System.Drawing.Point(8, 540)
        Me.chbRegex5.AutoSize = True
        Me.txbRegexGroup4.Location = New System.Drawing.Point(238, 540)
        Me.txbRegexGroup4.Size = New System.Drawing.Size(200, 20)
        Me.chbRegex4.Location = New System.Drawing.Point(468, 540)
        Me.chbRegex4.AutoSize = True
        Me.txbRegexGroup3.Location = New System.Drawing.Point(698, 540)
        Me.txbRegexGroup3.Size = New System.Drawing.Size(200, 20)
        Me.chbRegex3.Location = New System.Drawing.Point(8, 568)
        Me.chbRegex3.AutoSize = True
        Me.txbRegexGroup2.Location = New System.Drawing.Point(238, 568)
        Me.txbRegexGroup2.Size = New System.Drawing.Size(200, 20)
        Me.chbRegex2.Location = New System.Drawing.Point(468, 568)
        Me.chbRegex2.AutoSize = True
        Me.Label111.Location = New System.Drawing.Point(698, 568)
        Me.Label111.AutoSize = True
        Me.txbRegexGroup1.Location = New System.Drawing.Point(8, 596)
        Me.txbRegexGroup1.Size = New System.Drawing.Size(200, 20)
        Me.lbl1.Location = New System.Drawing.Point(238, 596)
        Me.lbl1.AutoSize = True
        Me.Label114.Location = New System.Drawing.Point(468, 596)
        Me.Label114.AutoSize = True
        Me.chbRegex1.Location = New System.Drawing.Point(698, 596)
        Me.chbRegex1.AutoSize = True
        Me.balken18.Location = New System.Drawing.Point(55, 265)
        Me.balken18.Size = New System.Drawing.Size(4, 48)
        Me.balken18.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken18.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox12.Location = New System.Drawing.Point(5, 265)
        Me.PictureBox12.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox12.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox12.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFax.Location = New System.Drawing.Point(65, 0)
        Me.pnlFax.Size = New System.Drawing.Size(954, 656)
        Me.pnlFax.AutoScroll = True
        Me.chBFaxEmailAfterFax.Location = New System.Drawing.Point(8, 8)
        Me.chBFaxEmailAfterFax.AutoSize = True
        Me.Label171.Location = New System.Drawing.Point(238, 8)
        Me.Label171.AutoSize = True
        Me.chbFaxLPRinstalled.Location = New System.Drawing.Point(468, 8)
        Me.chbFaxLPRinstalled.AutoSize = True
        Me.ddlFaxNumber.Location = New System.Drawing.Point(698, 8)
        Me.ddlFaxNumber.Size = New System.Drawing.Size(200, 21)
        Me.ddlFaxEmailTo.Location = New System.Drawing.Point(8, 36)
        Me.ddlFaxEmailTo.Size = New System.Drawing.Size(200, 21)
        Me.Label166.Location = New System.Drawing.Point(238, 36)
        Me.Label166.AutoSize = True
        Me.Label167.Location = New System.Drawing.Point(468, 36)
        Me.Label167.AutoSize = True
        Me.Label168.Location = New System.Drawing.Point(698, 36)
        Me.Label168.AutoSize = True
        Me.Label170.Location = New System.Drawing.Point(8, 64)
        Me.Label170.AutoSize = True
        Me.chbFaxSendFax.Location = New System.Drawing.Point(238, 64)
        Me.chbFaxSendFax.AutoSize = True
        Me.txbFaxIP.Location = New System.Drawing.Point(468, 64)
        Me.txbFaxIP.Size = New System.Drawing.Size(200, 20)
        Me.Label98.Location = New System.Drawing.Point(698, 64)
        Me.Label98.AutoSize = True
        Me.lblEnt3.Location = New System.Drawing.Point(8, 92)
        Me.lblEnt3.AutoSize = True
        Me.chbAddTextfieldEveryPage.Location = New System.Drawing.Point(238, 92)
        Me.chbAddTextfieldEveryPage.AutoSize = True
        Me.txbOCRZone7CharWhitelist.Location = New System.Drawing.Point(468, 92)
        Me.txbOCRZone7CharWhitelist.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone6CharWhitelist.Location = New System.Drawing.Point(698, 92)
        Me.txbOCRZone6CharWhitelist.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone5CharWhitelist.Location = New System.Drawing.Point(8, 120)
        Me.txbOCRZone5CharWhitelist.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone4CharWhitelist.Location = New System.Drawing.Point(238, 120)
        Me.txbOCRZone4CharWhitelist.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone3CharWhitelist.Location = New System.Drawing.Point(468, 120)
        Me.txbOCRZone3CharWhitelist.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone2CharWhitelist.Location = New System.Drawing.Point(698, 120)
        Me.txbOCRZone2CharWhitelist.Size = New System.Drawing.Size(200, 20)
        Me.txbOCRZone1CharWhitelist.Location = New System.Drawing.Point(8, 148)
        Me.txbOCRZone1CharWhitelist.Size = New System.Drawing.Size(200, 20)
        Me.btnAddUmlauts.Location = New System.Drawing.Point(238, 148)
        Me.btnAddUmlauts.Size = New System.Drawing.Size(100, 23)
        Me.btnAddDigits.Location = New System.Drawing.Point(468, 148)
        Me.btnAddDigits.Size = New System.Drawing.Size(100, 23)
        Me.btnSmallLetters.Location = New System.Drawing.Point(698, 148)
        Me.btnSmallLetters.Size = New System.Drawing.Size(100, 23)
        Me.btnCapitalLetters.Location = New System.Drawing.Point(8, 176)
        Me.btnCapitalLetters.Size = New System.Drawing.Size(100, 23)
        Me.txbCharWhitelist.Location = New System.Drawing.Point(238, 176)
        Me.txbCharWhitelist.Size = New System.Drawing.Size(200, 20)
        Me.Label125.Location = New System.Drawing.Point(468, 176)
        Me.Label125.AutoSize = True
        Me.pnlESM.Location = New System.Drawing.Point(65, 0)
        Me.pnlESM.Size = New System.Drawing.Size(954, 656)
        Me.pnlESM.AutoScroll = True
        Me.ddlESMSciptFile.Location = New System.Drawing.Point(8, 8)
        Me.ddlESMSciptFile.Size = New System.Drawing.Size(200, 21)
        Me.txbESMScript.Location = New System.Drawing.Point(238, 8)
        Me.txbESMScript.Size = New System.Drawing.Size(200, 20)
        Me.rbtESMEnd.Location = New System.Drawing.Point(468, 8)
        Me.rbtESMEnd.AutoSize = True
        Me.rbtESMBeforeStore.Location = New System.Drawing.Point(698, 8)
        Me.rbtESMBeforeStore.AutoSize = True
        Me.rbtESMStart.Location = New System.Drawing.Point(8, 36)
        Me.rbtESMStart.AutoSize = True
        Me.chbEnableESM.Location = New System.Drawing.Point(238, 36)
        Me.chbEnableESM.AutoSize = True
        Me.balken19.Location = New System.Drawing.Point(55, 421)
        Me.balken19.Size = New System.Drawing.Size(4, 48)
        Me.balken19.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox19.Location = New System.Drawing.Point(5, 421)
        Me.PictureBox19.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox19.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox19.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ddlESMVariables.Location = New System.Drawing.Point(468, 36)
        Me.ddlESMVariables.Size = New System.Drawing.Size(200, 21)
        Me.pnlPictureEnhancement.Location = New System.Drawing.Point(65, 0)
        Me.pnlPictureEnhancement.Size = New System.Drawing.Size(970, 714)
        Me.pnlPictureEnhancement.AutoScroll = True
        Me.chbPicBitonalRemoveIsolatedDots2x2.Location = New System.Drawing.Point(8, 8)
        Me.chbPicBitonalRemoveIsolatedDots2x2.AutoSize = True
        Me.chbPicDespeckleMore.Location = New System.Drawing.Point(238, 8)
        Me.chbPicDespeckleMore.AutoSize = True
        Me.chbPicDespeckle.Location = New System.Drawing.Point(468, 8)
        Me.chbPicDespeckle.AutoSize = True
        Me.Label156.Location = New System.Drawing.Point(698, 8)
        Me.Label156.AutoSize = True
        Me.Label173.Location = New System.Drawing.Point(8, 36)
        Me.Label173.AutoSize = True
        Me.chbPicDelate8Directions.Location = New System.Drawing.Point(238, 36)
        Me.chbPicDelate8Directions.AutoSize = True
        Me.chbPicDelate4Directions.Location = New System.Drawing.Point(468, 36)
        Me.chbPicDelate4Directions.AutoSize = True
        Me.chbPictureEnhancement.Location = New System.Drawing.Point(698, 36)
        Me.chbPictureEnhancement.AutoSize = True
        Me.Balken20.Location = New System.Drawing.Point(55, 265)
        Me.Balken20.Size = New System.Drawing.Size(4, 48)
        Me.Balken20.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Balken20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox20.Location = New System.Drawing.Point(5, 265)
        Me.PictureBox20.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox20.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox20.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chbPicRemoveHolePunch.Location = New System.Drawing.Point(8, 64)
        Me.chbPicRemoveHolePunch.AutoSize = True
        Me.chbPicAutoDeskew.Location = New System.Drawing.Point(238, 64)
        Me.chbPicAutoDeskew.AutoSize = True
        Me.chbPicFxBitonalErode8.Location = New System.Drawing.Point(468, 64)
        Me.chbPicFxBitonalErode8.AutoSize = True
        Me.Label99.Location = New System.Drawing.Point(698, 64)
        Me.Label99.AutoSize = True
        Me.chbPicRemoveLinesVertical.Location = New System.Drawing.Point(8, 92)
        Me.chbPicRemoveLinesVertical.AutoSize = True
        Me.chbPicRemoveLinesHorizontal.Location = New System.Drawing.Point(238, 92)
        Me.chbPicRemoveLinesHorizontal.AutoSize = True
        Me.chbPicRemoveBlueComponent.Location = New System.Drawing.Point(468, 92)
        Me.chbPicRemoveBlueComponent.AutoSize = True
        Me.chbPicRemoveGreenComponent.Location = New System.Drawing.Point(698, 92)
        Me.chbPicRemoveGreenComponent.AutoSize = True
        Me.chbPicRemoveRedComponent.Location = New System.Drawing.Point(8, 120)
        Me.chbPicRemoveRedComponent.AutoSize = True
        Me.chbConvertToBW.Location = New System.Drawing.Point(238, 120)
        Me.chbConvertToBW.AutoSize = True
        Me.txbPicBitonalTreshhold.Location = New System.Drawing.Point(468, 120)
        Me.txbPicBitonalTreshhold.Size = New System.Drawing.Size(200, 20)
        Me.chbPicConvertTo8BppGrayScaleAdv.Location = New System.Drawing.Point(698, 120)
        Me.chbPicConvertTo8BppGrayScaleAdv.AutoSize = True
        Me.Label165.Location = New System.Drawing.Point(8, 148)
        Me.Label165.AutoSize = True
        Me.lblEnt4.Location = New System.Drawing.Point(238, 148)
        Me.lblEnt4.AutoSize = True
        Me.lblExtractTextAsMetafilePageSeperator.Location = New System.Drawing.Point(468, 148)
        Me.lblExtractTextAsMetafilePageSeperator.AutoSize = True
        Me.txbExtractTextAsMetafilePageSeperator.Location = New System.Drawing.Point(698, 148)
        Me.txbExtractTextAsMetafilePageSeperator.Size = New System.Drawing.Size(200, 20)
        Me.chbExtractTextAsMetafile.Location = New System.Drawing.Point(8, 176)
        Me.chbExtractTextAsMetafile.AutoSize = True
        Me.lblLDAPserver5.Location = New System.Drawing.Point(238, 176)
        Me.lblLDAPserver5.AutoSize = True
        Me.txbLDAPserver5.Location = New System.Drawing.Point(468, 176)
        Me.txbLDAPserver5.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPserver4.Location = New System.Drawing.Point(698, 176)
        Me.lblLDAPserver4.AutoSize = True
        Me.txbLDAPserver4.Location = New System.Drawing.Point(8, 204)
        Me.txbLDAPserver4.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPserver3.Location = New System.Drawing.Point(238, 204)
        Me.lblLDAPserver3.AutoSize = True
        Me.txbLDAPserver3.Location = New System.Drawing.Point(468, 204)
        Me.txbLDAPserver3.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPserver2.Location = New System.Drawing.Point(698, 204)
        Me.lblLDAPserver2.AutoSize = True
        Me.txbLDAPserver2.Location = New System.Drawing.Point(8, 232)
        Me.txbLDAPserver2.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPserver.Location = New System.Drawing.Point(238, 232)
        Me.lblLDAPserver.AutoSize = True
        Me.txbLDAPserver.Location = New System.Drawing.Point(468, 232)
        Me.txbLDAPserver.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPRoot5.Location = New System.Drawing.Point(698, 232)
        Me.lblLDAPRoot5.AutoSize = True
        Me.txbLDAProot5.Location = New System.Drawing.Point(8, 260)
        Me.txbLDAProot5.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPRoot4.Location = New System.Drawing.Point(238, 260)
        Me.lblLDAPRoot4.AutoSize = True
        Me.txbLDAProot4.Location = New System.Drawing.Point(468, 260)
        Me.txbLDAProot4.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPRoot3.Location = New System.Drawing.Point(698, 260)
        Me.lblLDAPRoot3.AutoSize = True
        Me.txbLDAProot3.Location = New System.Drawing.Point(8, 288)
        Me.txbLDAProot3.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPRoot2.Location = New System.Drawing.Point(238, 288)
        Me.lblLDAPRoot2.AutoSize = True
        Me.txbLDAProot2.Location = New System.Drawing.Point(468, 288)
        Me.txbLDAProot2.Size = New System.Drawing.Size(200, 20)
        Me.lblLDAPping.Location = New System.Drawing.Point(698, 288)
        Me.lblLDAPping.AutoSize = True
        Me.pnlSlave.Location = New System.Drawing.Point(8, 548)
        Me.pnlSlave.Size = New System.Drawing.Size(928, 44)
        Me.pnlSlave.AutoScroll = True
        Me.Label174.Location = New System.Drawing.Point(8, 8)
        Me.Label174.AutoSize = True
        Me.Label175.Location = New System.Drawing.Point(238, 8)
        Me.Label175.AutoSize = True
        Me.lblmaster.Location = New System.Drawing.Point(468, 8)
        Me.lblmaster.AutoSize = True
        Me.TabControl3.Location = New System.Drawing.Point(8, 44)
        Me.TabControl3.Size = New System.Drawing.Size(954, 210)
        Me.TabPage9.AutoScroll = True
        Me.chbFixedPageRotation.Location = New System.Drawing.Point(8, 8)
        Me.chbFixedPageRotation.AutoSize = True
        Me.grpPDFSettings.Location = New System.Drawing.Point(8, 44)
        Me.grpPDFSettings.Size = New System.Drawing.Size(928, 128)
        Me.txbPDFStichwoerter.Location = New System.Drawing.Point(8, 8)
        Me.txbPDFStichwoerter.Size = New System.Drawing.Size(200, 20)
        Me.ddlPDFStichwoerterVariables.Location = New System.Drawing.Point(238, 8)
        Me.ddlPDFStichwoerterVariables.Size = New System.Drawing.Size(200, 21)
        Me.txbPDFThema.Location = New System.Drawing.Point(468, 8)
        Me.txbPDFThema.Size = New System.Drawing.Size(200, 20)
        Me.ddlPDFThemaVariables.Location = New System.Drawing.Point(698, 8)
        Me.ddlPDFThemaVariables.Size = New System.Drawing.Size(200, 21)
        Me.txbPDFVerfasser.Location = New System.Drawing.Point(8, 36)
        Me.txbPDFVerfasser.Size = New System.Drawing.Size(200, 20)
        Me.ddlPDFVerfasserVariables.Location = New System.Drawing.Point(238, 36)
        Me.ddlPDFVerfasserVariables.Size = New System.Drawing.Size(200, 21)
        Me.txbPDFTitel.Location = New System.Drawing.Point(468, 36)
        Me.txbPDFTitel.Size = New System.Drawing.Size(200, 20)
        Me.ddlPDFTitelVariables.Location = New System.Drawing.Point(698, 36)
        Me.ddlPDFTitelVariables.Size = New System.Drawing.Size(200, 21)
        Me.Label58.Location = New System.Drawing.Point(8, 64)
        Me.Label58.AutoSize = True
        Me.Label57.Location = New System.Drawing.Point(238, 64)
        Me.Label57.AutoSize = True
        Me.Label56.Location = New System.Drawing.Point(468, 64)
        Me.Label56.AutoSize = True
        Me.Label55.Location = New System.Drawing.Point(698, 64)
        Me.Label55.AutoSize = True
        Me.ddlRotationDegrees.Location = New System.Drawing.Point(8, 92)
        Me.ddlRotationDegrees.Size = New System.Drawing.Size(200, 21)
        Me.chbPdfRotation.Location = New System.Drawing.Point(238, 92)
        Me.chbPdfRotation.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(468, 92)
        Me.Label7.AutoSize = True
        Me.TabPage11.AutoScroll = True
        Me.chbdsDigitalSign.Location = New System.Drawing.Point(8, 8)
        Me.chbdsDigitalSign.AutoSize = True
        Me.btnDigitalCertificate.Location = New System.Drawing.Point(238, 8)
        Me.btnDigitalCertificate.Size = New System.Drawing.Size(100, 23)
        Me.lblSignPDF.Location = New System.Drawing.Point(468, 8)
        Me.lblSignPDF.AutoSize = True
        Me.txbChangeFileOwner.Location = New System.Drawing.Point(698, 8)
        Me.txbChangeFileOwner.Size = New System.Drawing.Size(200, 20)
        Me.ddlChangeFileOwner.Location = New System.Drawing.Point(8, 36)
        Me.ddlChangeFileOwner.Size = New System.Drawing.Size(200, 21)
        Me.chbChangeFileOwner.Location = New System.Drawing.Point(238, 36)
        Me.chbChangeFileOwner.AutoSize = True
        Me.lblTotalpageCounterDigitsExample.Location = New System.Drawing.Point(468, 36)
        Me.lblTotalpageCounterDigitsExample.AutoSize = True
        Me.TabControl4.Location = New System.Drawing.Point(8, 44)
        Me.TabControl4.Size = New System.Drawing.Size(938, 270)
        Me.TabPage12.AutoScroll = True
        Me.Label178.Location = New System.Drawing.Point(8, 8)
        Me.Label178.AutoSize = True
        Me.txbFolderResponseDelay.Location = New System.Drawing.Point(238, 8)
        Me.txbFolderResponseDelay.Size = New System.Drawing.Size(200, 20)
        Me.Label172.Location = New System.Drawing.Point(468, 8)
        Me.Label172.AutoSize = True
        Me.chbUpfrontToPDF.Location = New System.Drawing.Point(698, 8)
        Me.chbUpfrontToPDF.AutoSize = True
        Me.Label121.Location = New System.Drawing.Point(8, 36)
        Me.Label121.AutoSize = True
        Me.Label120.Location = New System.Drawing.Point(238, 36)
        Me.Label120.AutoSize = True
        Me.txbFilterPath.Location = New System.Drawing.Point(468, 36)
        Me.txbFilterPath.Size = New System.Drawing.Size(200, 20)
        Me.Label64.Location = New System.Drawing.Point(698, 36)
        Me.Label64.AutoSize = True
        Me.Label65.Location = New System.Drawing.Point(8, 64)
        Me.Label65.AutoSize = True
        Me.txbFilterFilename.Location = New System.Drawing.Point(238, 64)
        Me.txbFilterFilename.Size = New System.Drawing.Size(200, 20)
        Me.Label62.Location = New System.Drawing.Point(468, 64)
        Me.Label62.AutoSize = True
        Me.Label63.Location = New System.Drawing.Point(698, 64)
        Me.Label63.AutoSize = True
        Me.Label61.Location = New System.Drawing.Point(8, 92)
        Me.Label61.AutoSize = True
        Me.Label60.Location = New System.Drawing.Point(238, 92)
        Me.Label60.AutoSize = True
        Me.txbFolderpriority.Location = New System.Drawing.Point(468, 92)
        Me.txbFolderpriority.Size = New System.Drawing.Size(200, 20)
        Me.Label59.Location = New System.Drawing.Point(698, 92)
        Me.Label59.AutoSize = True
        Me.txbfileFilterOCR.Location = New System.Drawing.Point(8, 120)
        Me.txbfileFilterOCR.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteSource.Location = New System.Drawing.Point(238, 120)
        Me.chbDeleteSource.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(468, 120)
        Me.Label3.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(698, 120)
        Me.Label2.AutoSize = True
        Me.TabPage13.AutoScroll = True
        Me.btnTestString.Location = New System.Drawing.Point(8, 8)
        Me.btnTestString.Size = New System.Drawing.Size(100, 23)
        Me.txbReadStringRegEx.Location = New System.Drawing.Point(238, 8)
        Me.txbReadStringRegEx.Size = New System.Drawing.Size(200, 20)
        Me.lblReadString.Location = New System.Drawing.Point(468, 8)
        Me.lblReadString.AutoSize = True
        Me.rbtReadString.Location = New System.Drawing.Point(698, 8)
        Me.rbtReadString.AutoSize = True
        Me.Label177.Location = New System.Drawing.Point(8, 36)
        Me.Label177.AutoSize = True
        Me.btnPanelPlusTest.Location = New System.Drawing.Point(238, 36)
        Me.btnPanelPlusTest.Size = New System.Drawing.Size(100, 23)
        Me.btnXstTest.Location = New System.Drawing.Point(468, 36)
        Me.btnXstTest.Size = New System.Drawing.Size(100, 23)
        Me.btnXmlTest.Location = New System.Drawing.Point(698, 36)
        Me.btnXmlTest.Size = New System.Drawing.Size(100, 23)
        Me.txbReadASCIIRegEx.Location = New System.Drawing.Point(8, 64)
        Me.txbReadASCIIRegEx.Size = New System.Drawing.Size(200, 20)
        Me.lblReadASCIIRegEx.Location = New System.Drawing.Point(238, 64)
        Me.lblReadASCIIRegEx.AutoSize = True
        Me.rbtReadNothing.Location = New System.Drawing.Point(468, 64)
        Me.rbtReadNothing.AutoSize = True
        Me.rbtReadOtherXml.Location = New System.Drawing.Point(698, 64)
        Me.rbtReadOtherXml.AutoSize = True
        Me.rbtReadKyoXml.Location = New System.Drawing.Point(8, 92)
        Me.rbtReadKyoXml.AutoSize = True
        Me.rbtReadXeroxXst.Location = New System.Drawing.Point(238, 92)
        Me.rbtReadXeroxXst.AutoSize = True
        Me.lblXeroxMeta.Location = New System.Drawing.Point(468, 92)
        Me.lblXeroxMeta.AutoSize = True
        Me.TabPage14.AutoScroll = True
        Me.Label176.Location = New System.Drawing.Point(8, 8)
        Me.Label176.AutoSize = True
        Me.chbPickLog.Location = New System.Drawing.Point(238, 8)
        Me.chbPickLog.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(468, 8)
        Me.Label5.AutoSize = True
        Me.ddlLoglevel.Location = New System.Drawing.Point(698, 8)
        Me.ddlLoglevel.Size = New System.Drawing.Size(200, 21)
        Me.txbReadStringFileExtension.Location = New System.Drawing.Point(8, 36)
        Me.txbReadStringFileExtension.Size = New System.Drawing.Size(200, 20)
        Me.lblReadStringFileExtension.Location = New System.Drawing.Point(238, 36)
        Me.lblReadStringFileExtension.AutoSize = True
        Me.TabPage15.AutoScroll = True
        Me.ddlAddBarcodeStampVar.Location = New System.Drawing.Point(8, 8)
        Me.ddlAddBarcodeStampVar.Size = New System.Drawing.Size(200, 21)
        Me.chbAddBarcodeStampEveryPage.Location = New System.Drawing.Point(238, 8)
        Me.chbAddBarcodeStampEveryPage.AutoSize = True
        Me.Label180.Location = New System.Drawing.Point(468, 8)
        Me.Label180.AutoSize = True
        Me.txbAddBarcodeStampFaktor.Location = New System.Drawing.Point(698, 8)
        Me.txbAddBarcodeStampFaktor.Size = New System.Drawing.Size(200, 20)
        Me.Label181.Location = New System.Drawing.Point(8, 36)
        Me.Label181.AutoSize = True
        Me.Label182.Location = New System.Drawing.Point(238, 36)
        Me.Label182.AutoSize = True
        Me.Label183.Location = New System.Drawing.Point(468, 36)
        Me.Label183.AutoSize = True
        Me.Label184.Location = New System.Drawing.Point(698, 36)
        Me.Label184.AutoSize = True
        Me.txbAddBarcodeStampDistLeft.Location = New System.Drawing.Point(8, 64)
        Me.txbAddBarcodeStampDistLeft.Size = New System.Drawing.Size(200, 20)
        Me.txbAddBarcodeStampDistTop.Location = New System.Drawing.Point(238, 64)
        Me.txbAddBarcodeStampDistTop.Size = New System.Drawing.Size(200, 20)
        Me.txbAddBarcodeStampValue.Location = New System.Drawing.Point(468, 64)
        Me.txbAddBarcodeStampValue.Size = New System.Drawing.Size(200, 20)
        Me.chbAddBarcodeStamp.Location = New System.Drawing.Point(698, 64)
        Me.chbAddBarcodeStamp.AutoSize = True
        Me.lblServiceStatus.Location = New System.Drawing.Point(8, 176)
        Me.lblServiceStatus.AutoSize = True
        Me.Label185.Location = New System.Drawing.Point(8, 92)
        Me.Label185.AutoSize = True
        Me.txbEmailMaxAttachmentSize.Location = New System.Drawing.Point(238, 92)
        Me.txbEmailMaxAttachmentSize.Size = New System.Drawing.Size(200, 20)
        Me.Label179.Location = New System.Drawing.Point(468, 92)
        Me.Label179.AutoSize = True
        Me.chbEmailCheckAttachmentSize.Location = New System.Drawing.Point(698, 92)
        Me.chbEmailCheckAttachmentSize.AutoSize = True
        Me.txbReplaceCharacterZone7.Location = New System.Drawing.Point(8, 120)
        Me.txbReplaceCharacterZone7.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteBlanksZone7.Location = New System.Drawing.Point(238, 120)
        Me.chbDeleteBlanksZone7.AutoSize = True
        Me.txbReplaceCharacterZone6.Location = New System.Drawing.Point(468, 120)
        Me.txbReplaceCharacterZone6.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteBlanksZone6.Location = New System.Drawing.Point(698, 120)
        Me.chbDeleteBlanksZone6.AutoSize = True
        Me.txbReplaceCharacterZone5.Location = New System.Drawing.Point(8, 148)
        Me.txbReplaceCharacterZone5.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteBlanksZone5.Location = New System.Drawing.Point(238, 148)
        Me.chbDeleteBlanksZone5.AutoSize = True
        Me.txbReplaceCharacterZone4.Location = New System.Drawing.Point(468, 148)
        Me.txbReplaceCharacterZone4.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteBlanksZone4.Location = New System.Drawing.Point(698, 148)
        Me.chbDeleteBlanksZone4.AutoSize = True
        Me.txbReplaceCharacterZone3.Location = New System.Drawing.Point(8, 176)
        Me.txbReplaceCharacterZone3.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteBlanksZone3.Location = New System.Drawing.Point(238, 176)
        Me.chbDeleteBlanksZone3.AutoSize = True
        Me.txbReplaceCharacterZone2.Location = New System.Drawing.Point(468, 176)
        Me.txbReplaceCharacterZone2.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteBlanksZone2.Location = New System.Drawing.Point(698, 176)
        Me.chbDeleteBlanksZone2.AutoSize = True
        Me.txbReplaceCharacterZone1.Location = New System.Drawing.Point(8, 204)
        Me.txbReplaceCharacterZone1.Size = New System.Drawing.Size(200, 20)
        Me.chbDeleteBlanksZone1.Location = New System.Drawing.Point(238, 204)
        Me.chbDeleteBlanksZone1.AutoSize = True
        Me.Label187.Location = New System.Drawing.Point(468, 204)
        Me.Label187.AutoSize = True
        Me.Label186.Location = New System.Drawing.Point(698, 204)
        Me.Label186.AutoSize = True
        Me.pnlDataExchanger.Location = New System.Drawing.Point(65, 0)
        Me.pnlDataExchanger.Size = New System.Drawing.Size(970, 714)
        Me.pnlDataExchanger.AutoScroll = True
        Me.Label224.Location = New System.Drawing.Point(8, 8)
        Me.Label224.AutoSize = True
        Me.Balken21.Location = New System.Drawing.Point(55, 317)
        Me.Balken21.Size = New System.Drawing.Size(4, 48)
        Me.Balken21.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.Balken21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox21.Location = New System.Drawing.Point(5, 317)
        Me.PictureBox21.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox21.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox21.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstDataExchanger.Location = New System.Drawing.Point(8, 128)
        Me.lstDataExchanger.Size = New System.Drawing.Size(440, 150)
        Me.pcbMetadataPlus.Location = New System.Drawing.Point(238, 8)
        Me.pcbMetadataPlus.Size = New System.Drawing.Size(48, 48)
        Me.pcbMetadataPlus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pcbMetadataPlus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ddlNewDataExchangerCommand.Location = New System.Drawing.Point(468, 8)
        Me.ddlNewDataExchangerCommand.Size = New System.Drawing.Size(200, 21)
        Me.ddlNewDataExchangerVariable.Location = New System.Drawing.Point(698, 8)
        Me.ddlNewDataExchangerVariable.Size = New System.Drawing.Size(200, 21)
        Me.txbNewDataExchangerValue2.Location = New System.Drawing.Point(8, 36)
        Me.txbNewDataExchangerValue2.Size = New System.Drawing.Size(200, 20)
        Me.txbNewDataExchangerValue1.Location = New System.Drawing.Point(238, 36)
        Me.txbNewDataExchangerValue1.Size = New System.Drawing.Size(200, 20)
        Me.lblNewDataExchangerValue2.Location = New System.Drawing.Point(468, 36)
        Me.lblNewDataExchangerValue2.AutoSize = True
        Me.lblNewDataExchangerValue1.Location = New System.Drawing.Point(698, 36)
        Me.lblNewDataExchangerValue1.AutoSize = True
        Me.pcbMetadataMinus.Location = New System.Drawing.Point(8, 64)
        Me.pcbMetadataMinus.Size = New System.Drawing.Size(48, 48)
        Me.pcbMetadataMinus.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pcbMetadataMinus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox7.Location = New System.Drawing.Point(238, 64)
        Me.PictureBox7.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox7.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chbMakePDFA.Location = New System.Drawing.Point(468, 64)
        Me.chbMakePDFA.AutoSize = True
        Me.ddlPDF_A_Standard.Location = New System.Drawing.Point(698, 64)
        Me.ddlPDF_A_Standard.Size = New System.Drawing.Size(200, 21)
        Me.Label188.Location = New System.Drawing.Point(8, 92)
        Me.Label188.AutoSize = True
        Me.txbBlankSpaceDetectorValue.Location = New System.Drawing.Point(238, 92)
        Me.txbBlankSpaceDetectorValue.Size = New System.Drawing.Size(200, 20)
        Me.pnlCloud.Location = New System.Drawing.Point(65, 0)
        Me.pnlCloud.Size = New System.Drawing.Size(954, 656)
        Me.pnlCloud.AutoScroll = True
        Me.chbCloudGoogleDriveActive.Location = New System.Drawing.Point(8, 8)
        Me.chbCloudGoogleDriveActive.AutoSize = True
        Me.balken22.Location = New System.Drawing.Point(55, 473)
        Me.balken22.Size = New System.Drawing.Size(4, 48)
        Me.balken22.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox22.Location = New System.Drawing.Point(5, 473)
        Me.PictureBox22.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox22.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox22.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TabControl5.Location = New System.Drawing.Point(8, 44)
        Me.TabControl5.Size = New System.Drawing.Size(938, 298)
        Me.TabPage16.AutoScroll = True
        Me.TabPage17.AutoScroll = True
        Me.Label190.Location = New System.Drawing.Point(8, 8)
        Me.Label190.AutoSize = True
        Me.btnGDriveAuthorize.Location = New System.Drawing.Point(238, 8)
        Me.btnGDriveAuthorize.Size = New System.Drawing.Size(100, 23)
        Me.ddlCloudGdriveVariablesFilename.Location = New System.Drawing.Point(468, 8)
        Me.ddlCloudGdriveVariablesFilename.Size = New System.Drawing.Size(200, 21)
        Me.ddlCloudGdriveVariablesFoldername.Location = New System.Drawing.Point(698, 8)
        Me.ddlCloudGdriveVariablesFoldername.Size = New System.Drawing.Size(200, 21)
        Me.txbCloudGDriveFilename.Location = New System.Drawing.Point(8, 36)
        Me.txbCloudGDriveFilename.Size = New System.Drawing.Size(200, 20)
        Me.txbCloudGDriveFolder.Location = New System.Drawing.Point(238, 36)
        Me.txbCloudGDriveFolder.Size = New System.Drawing.Size(200, 20)
        Me.Label191.Location = New System.Drawing.Point(468, 36)
        Me.Label191.AutoSize = True
        Me.Label189.Location = New System.Drawing.Point(698, 36)
        Me.Label189.AutoSize = True
        Me.chbCloudSharepointRenameIfExists.Location = New System.Drawing.Point(8, 64)
        Me.chbCloudSharepointRenameIfExists.AutoSize = True
        Me.chbCloudSharepointOverwriteIfExists.Location = New System.Drawing.Point(238, 64)
        Me.chbCloudSharepointOverwriteIfExists.AutoSize = True
        Me.txbCloudSharepointURI.Location = New System.Drawing.Point(468, 64)
        Me.txbCloudSharepointURI.Size = New System.Drawing.Size(200, 20)
        Me.Label194.Location = New System.Drawing.Point(698, 64)
        Me.Label194.AutoSize = True
        Me.Label195.Location = New System.Drawing.Point(8, 92)
        Me.Label195.AutoSize = True
        Me.ddlCloudSharePointVariablesFilename.Location = New System.Drawing.Point(238, 92)
        Me.ddlCloudSharePointVariablesFilename.Size = New System.Drawing.Size(200, 21)
        Me.ddlCloudSharePointVariablesFoldername.Location = New System.Drawing.Point(468, 92)
        Me.ddlCloudSharePointVariablesFoldername.Size = New System.Drawing.Size(200, 21)
        Me.txbCloudSharepointFilename.Location = New System.Drawing.Point(698, 92)
        Me.txbCloudSharepointFilename.Size = New System.Drawing.Size(200, 20)
        Me.txbCloudSharepointFoldername.Location = New System.Drawing.Point(8, 120)
        Me.txbCloudSharepointFoldername.Size = New System.Drawing.Size(200, 20)
        Me.Label192.Location = New System.Drawing.Point(238, 120)
        Me.Label192.AutoSize = True
        Me.Label193.Location = New System.Drawing.Point(468, 120)
        Me.Label193.AutoSize = True
        Me.chbCloudSharepointActive.Location = New System.Drawing.Point(698, 120)
        Me.chbCloudSharepointActive.AutoSize = True
        Me.txbCloudSharepointUserpassword.Location = New System.Drawing.Point(8, 148)
        Me.txbCloudSharepointUserpassword.Size = New System.Drawing.Size(200, 20)
        Me.txbCloudSharepointUseremail.Location = New System.Drawing.Point(238, 148)
        Me.txbCloudSharepointUseremail.Size = New System.Drawing.Size(200, 20)
        Me.Label196.Location = New System.Drawing.Point(468, 148)
        Me.Label196.AutoSize = True
        Me.Label197.Location = New System.Drawing.Point(698, 148)
        Me.Label197.AutoSize = True
        Me.TabPage18.AutoScroll = True
        Me.txbCloudDropboxAccessToken.Location = New System.Drawing.Point(8, 8)
        Me.txbCloudDropboxAccessToken.Size = New System.Drawing.Size(200, 20)
        Me.DropboxAccessTokenLabel.Location = New System.Drawing.Point(238, 8)
        Me.DropboxAccessTokenLabel.AutoSize = True
        Me.ddlCloudDropboxVariablesFilename.Location = New System.Drawing.Point(468, 8)
        Me.ddlCloudDropboxVariablesFilename.Size = New System.Drawing.Size(200, 21)
        Me.ddlCloudDropboxVariablesFoldername.Location = New System.Drawing.Point(698, 8)
        Me.ddlCloudDropboxVariablesFoldername.Size = New System.Drawing.Size(200, 21)
        Me.txbCloudDropboxFilename.Location = New System.Drawing.Point(8, 36)
        Me.txbCloudDropboxFilename.Size = New System.Drawing.Size(200, 20)
        Me.txbCloudDropboxFoldername.Location = New System.Drawing.Point(238, 36)
        Me.txbCloudDropboxFoldername.Size = New System.Drawing.Size(200, 20)
        Me.Label198.Location = New System.Drawing.Point(468, 36)
        Me.Label198.AutoSize = True
        Me.Label199.Location = New System.Drawing.Point(698, 36)
        Me.Label199.AutoSize = True
        Me.chbCloudDropboxEnabled.Location = New System.Drawing.Point(8, 64)
        Me.chbCloudDropboxEnabled.AutoSize = True
        Me.chbCloudDropboxRenameIfExist.Location = New System.Drawing.Point(238, 64)
        Me.chbCloudDropboxRenameIfExist.AutoSize = True
        Me.chbCloudDropboxOverwriteIfExists.Location = New System.Drawing.Point(468, 64)
        Me.chbCloudDropboxOverwriteIfExists.AutoSize = True
        Me.chbAttachMetadataFileToPDF.Location = New System.Drawing.Point(698, 64)
        Me.chbAttachMetadataFileToPDF.AutoSize = True
        Me.ddlCloudGdriveFolderBrowser.Location = New System.Drawing.Point(8, 92)
        Me.ddlCloudGdriveFolderBrowser.Size = New System.Drawing.Size(200, 21)
        Me.Label200.Location = New System.Drawing.Point(238, 92)
        Me.Label200.AutoSize = True
        Me.TabPage19.AutoScroll = True
        Me.ddlCloudFtpBasefolder.Location = New System.Drawing.Point(8, 8)
        Me.ddlCloudFtpBasefolder.Size = New System.Drawing.Size(200, 21)
        Me.Label205.Location = New System.Drawing.Point(238, 8)
        Me.Label205.AutoSize = True
        Me.txbCloudFtpPassword.Location = New System.Drawing.Point(468, 8)
        Me.txbCloudFtpPassword.Size = New System.Drawing.Size(200, 20)
        Me.Label204.Location = New System.Drawing.Point(698, 8)
        Me.Label204.AutoSize = True
        Me.chbCloudFtpRenameIfExist.Location = New System.Drawing.Point(8, 36)
        Me.chbCloudFtpRenameIfExist.AutoSize = True
        Me.chbCloudFtpOverwriteIfExists.Location = New System.Drawing.Point(238, 36)
        Me.chbCloudFtpOverwriteIfExists.AutoSize = True
        Me.txbCloudFtpUsername.Location = New System.Drawing.Point(468, 36)
        Me.txbCloudFtpUsername.Size = New System.Drawing.Size(200, 20)
        Me.Label201.Location = New System.Drawing.Point(698, 36)
        Me.Label201.AutoSize = True
        Me.ddlCloudFtpVariablesFilename.Location = New System.Drawing.Point(8, 64)
        Me.ddlCloudFtpVariablesFilename.Size = New System.Drawing.Size(200, 21)
        Me.ddlCloudFtpVariablesFoldername.Location = New System.Drawing.Point(238, 64)
        Me.ddlCloudFtpVariablesFoldername.Size = New System.Drawing.Size(200, 21)
        Me.txbCloudFtpFilename.Location = New System.Drawing.Point(468, 64)
        Me.txbCloudFtpFilename.Size = New System.Drawing.Size(200, 20)
        Me.txbCloudFtpFoldername.Location = New System.Drawing.Point(698, 64)
        Me.txbCloudFtpFoldername.Size = New System.Drawing.Size(200, 20)
        Me.Label202.Location = New System.Drawing.Point(8, 92)
        Me.Label202.AutoSize = True
        Me.Label203.Location = New System.Drawing.Point(238, 92)
        Me.Label203.AutoSize = True
        Me.chbCloudFtpActiv.Location = New System.Drawing.Point(468, 92)
        Me.chbCloudFtpActiv.AutoSize = True
        Me.txbCloudFtpServerAddress.Location = New System.Drawing.Point(698, 92)
        Me.txbCloudFtpServerAddress.Size = New System.Drawing.Size(200, 20)
        Me.Label206.Location = New System.Drawing.Point(8, 120)
        Me.Label206.AutoSize = True
        Me.chbCloudDeleteFileAfterProcess.Location = New System.Drawing.Point(238, 120)
        Me.chbCloudDeleteFileAfterProcess.AutoSize = True
        Me.chbCloudGDriveRenameFileIfExist.Location = New System.Drawing.Point(468, 120)
        Me.chbCloudGDriveRenameFileIfExist.AutoSize = True
        Me.ddlCloudSharepointBaseFolder.Location = New System.Drawing.Point(698, 120)
        Me.ddlCloudSharepointBaseFolder.Size = New System.Drawing.Size(200, 21)
        Me.chbBlankPageSplitting.Location = New System.Drawing.Point(8, 148)
        Me.chbBlankPageSplitting.AutoSize = True
        Me.txbDeletePagesWithSpecificTextRegEx3G.Location = New System.Drawing.Point(238, 148)
        Me.txbDeletePagesWithSpecificTextRegEx3G.Size = New System.Drawing.Size(200, 20)
        Me.txbDeletePagesWithSpecificTextRegEx3.Location = New System.Drawing.Point(468, 148)
        Me.txbDeletePagesWithSpecificTextRegEx3.Size = New System.Drawing.Size(200, 20)
        Me.Label210.Location = New System.Drawing.Point(698, 148)
        Me.Label210.AutoSize = True
        Me.txbDeletePagesWithSpecificTextRegEx2G.Location = New System.Drawing.Point(8, 176)
        Me.txbDeletePagesWithSpecificTextRegEx2G.Size = New System.Drawing.Size(200, 20)
        Me.txbDeletePagesWithSpecificTextRegEx2.Location = New System.Drawing.Point(238, 176)
        Me.txbDeletePagesWithSpecificTextRegEx2.Size = New System.Drawing.Size(200, 20)
        Me.Label209.Location = New System.Drawing.Point(468, 176)
        Me.Label209.AutoSize = True
        Me.txbDeletePagesWithSpecificTextRegEx1G.Location = New System.Drawing.Point(698, 176)
        Me.txbDeletePagesWithSpecificTextRegEx1G.Size = New System.Drawing.Size(200, 20)
        Me.Label208.Location = New System.Drawing.Point(8, 204)
        Me.Label208.AutoSize = True
        Me.Label207.Location = New System.Drawing.Point(238, 204)
        Me.Label207.AutoSize = True
        Me.txbDeletePagesWithSpecificTextRegEx1.Location = New System.Drawing.Point(468, 204)
        Me.txbDeletePagesWithSpecificTextRegEx1.Size = New System.Drawing.Size(200, 20)
        Me.chbDeletePagesWithSpecificText.Location = New System.Drawing.Point(698, 204)
        Me.chbDeletePagesWithSpecificText.AutoSize = True
        Me.lblEnt5.Location = New System.Drawing.Point(8, 232)
        Me.lblEnt5.AutoSize = True
        Me.chbPicFXEdgeEnhance.Location = New System.Drawing.Point(238, 232)
        Me.chbPicFXEdgeEnhance.AutoSize = True
        Me.ddlLoggedInUserFromVar.Location = New System.Drawing.Point(468, 232)
        Me.ddlLoggedInUserFromVar.Size = New System.Drawing.Size(200, 21)
        Me.lblLDAPLoggedInUSerFromVar.Location = New System.Drawing.Point(698, 232)
        Me.lblLDAPLoggedInUSerFromVar.AutoSize = True
        Me.pnlIpaInpunt.Location = New System.Drawing.Point(65, 0)
        Me.pnlIpaInpunt.Size = New System.Drawing.Size(954, 430)
        Me.pnlIpaInpunt.AutoScroll = True
        Me.lblInputIntegration.Location = New System.Drawing.Point(8, 8)
        Me.lblInputIntegration.AutoSize = True
        Me.lblIntegrationName.Location = New System.Drawing.Point(238, 8)
        Me.lblIntegrationName.AutoSize = True
        Me.txbIpaDesktopClient_ProcessName.Location = New System.Drawing.Point(468, 8)
        Me.txbIpaDesktopClient_ProcessName.Size = New System.Drawing.Size(200, 20)
        Me.chbIpaDesktopClient_activ.Location = New System.Drawing.Point(698, 8)
        Me.chbIpaDesktopClient_activ.AutoSize = True
        Me.balken23.Location = New System.Drawing.Point(55, 109)
        Me.balken23.Size = New System.Drawing.Size(4, 48)
        Me.balken23.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox23.Location = New System.Drawing.Point(5, 109)
        Me.PictureBox23.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox23.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox23.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chbCloudSharepointOnline.Location = New System.Drawing.Point(8, 36)
        Me.chbCloudSharepointOnline.AutoSize = True
        Me.chbInputMoveFileAfterProcess.Location = New System.Drawing.Point(238, 36)
        Me.chbInputMoveFileAfterProcess.AutoSize = True
        Me.txbInputMoveFileAfterProcessFoldername.Location = New System.Drawing.Point(468, 36)
        Me.txbInputMoveFileAfterProcessFoldername.Size = New System.Drawing.Size(200, 20)
        Me.btnInputMoveFileAfterProcessSelectFolder.Location = New System.Drawing.Point(698, 36)
        Me.btnInputMoveFileAfterProcessSelectFolder.Size = New System.Drawing.Size(100, 23)
        Me.txbFileFormatNotConvertableFolder.Location = New System.Drawing.Point(8, 64)
        Me.txbFileFormatNotConvertableFolder.Size = New System.Drawing.Size(200, 20)
        Me.Label214.Location = New System.Drawing.Point(238, 64)
        Me.Label214.AutoSize = True
        Me.Label213.Location = New System.Drawing.Point(468, 64)
        Me.Label213.AutoSize = True
        Me.txbFileFormatNotConvertableEmail.Location = New System.Drawing.Point(698, 64)
        Me.txbFileFormatNotConvertableEmail.Size = New System.Drawing.Size(200, 20)
        Me.chbFileFormatNotConvertableAlwaysMail.Location = New System.Drawing.Point(8, 92)
        Me.chbFileFormatNotConvertableAlwaysMail.AutoSize = True
        Me.chbChangeFolderOwner.Location = New System.Drawing.Point(238, 92)
        Me.chbChangeFolderOwner.AutoSize = True
        Me.Label216.Location = New System.Drawing.Point(468, 92)
        Me.Label216.AutoSize = True
        Me.txbBC7IsJobSplitterValue.Location = New System.Drawing.Point(698, 92)
        Me.txbBC7IsJobSplitterValue.Size = New System.Drawing.Size(200, 20)
        Me.chbBC7IsJobSplitter.Location = New System.Drawing.Point(8, 120)
        Me.chbBC7IsJobSplitter.AutoSize = True
        Me.balken24.Location = New System.Drawing.Point(55, 161)
        Me.balken24.Size = New System.Drawing.Size(4, 48)
        Me.balken24.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox24.Location = New System.Drawing.Point(5, 161)
        Me.PictureBox24.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox24.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox24.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlXerox.Location = New System.Drawing.Point(65, 0)
        Me.pnlXerox.Size = New System.Drawing.Size(954, 430)
        Me.pnlXerox.AutoScroll = True
        Me.Label211.Location = New System.Drawing.Point(8, 8)
        Me.Label211.AutoSize = True
        Me.Label212.Location = New System.Drawing.Point(238, 8)
        Me.Label212.AutoSize = True
        Me.Label217.Location = New System.Drawing.Point(468, 8)
        Me.Label217.AutoSize = True
        Me.txbXeroxEmbProcessname.Location = New System.Drawing.Point(698, 8)
        Me.txbXeroxEmbProcessname.Size = New System.Drawing.Size(200, 20)
        Me.chbXeroxEmbActive.Location = New System.Drawing.Point(8, 36)
        Me.chbXeroxEmbActive.AutoSize = True
        Me.ddlXeroxEmbAusgabefarbe.Location = New System.Drawing.Point(238, 36)
        Me.ddlXeroxEmbAusgabefarbe.Size = New System.Drawing.Size(200, 21)
        Me.Label221.Location = New System.Drawing.Point(468, 36)
        Me.Label221.AutoSize = True
        Me.Label220.Location = New System.Drawing.Point(698, 36)
        Me.Label220.AutoSize = True
        Me.Label219.Location = New System.Drawing.Point(8, 64)
        Me.Label219.AutoSize = True
        Me.ddlXeroxEmbVorlagenaufdruck.Location = New System.Drawing.Point(238, 64)
        Me.ddlXeroxEmbVorlagenaufdruck.Size = New System.Drawing.Size(200, 21)
        Me.Label218.Location = New System.Drawing.Point(468, 64)
        Me.Label218.AutoSize = True
        Me.txbXeroxEmbDescription.Location = New System.Drawing.Point(698, 64)
        Me.txbXeroxEmbDescription.Size = New System.Drawing.Size(200, 20)
        Me.Label226.Location = New System.Drawing.Point(8, 92)
        Me.Label226.AutoSize = True
        Me.ddlXeroxEmbXst.Location = New System.Drawing.Point(238, 92)
        Me.ddlXeroxEmbXst.Size = New System.Drawing.Size(200, 21)
        Me.Label225.Location = New System.Drawing.Point(468, 92)
        Me.Label225.AutoSize = True
        Me.ddlXeroxEmbVorlagenformat.Location = New System.Drawing.Point(698, 92)
        Me.ddlXeroxEmbVorlagenformat.Size = New System.Drawing.Size(200, 21)
        Me.Label223.Location = New System.Drawing.Point(8, 120)
        Me.Label223.AutoSize = True
        Me.Label222.Location = New System.Drawing.Point(238, 120)
        Me.Label222.AutoSize = True
        Me.ddlXeroxEmbAuflösung.Location = New System.Drawing.Point(468, 120)
        Me.ddlXeroxEmbAuflösung.Size = New System.Drawing.Size(200, 21)
        Me.Label228.Location = New System.Drawing.Point(698, 120)
        Me.Label228.AutoSize = True
        Me.ddlXeroxEmbOutputformat.Location = New System.Drawing.Point(8, 148)
        Me.ddlXeroxEmbOutputformat.Size = New System.Drawing.Size(200, 21)
        Me.Label227.Location = New System.Drawing.Point(238, 148)
        Me.Label227.AutoSize = True
        Me.TabPage20.AutoScroll = True
        Me.txbCloudWebdavPort.Location = New System.Drawing.Point(8, 8)
        Me.txbCloudWebdavPort.Size = New System.Drawing.Size(200, 20)
        Me.Label232.Location = New System.Drawing.Point(238, 8)
        Me.Label232.AutoSize = True
        Me.txbCloudWebdavUrl.Location = New System.Drawing.Point(468, 8)
        Me.txbCloudWebdavUrl.Size = New System.Drawing.Size(200, 20)
        Me.Label229.Location = New System.Drawing.Point(698, 8)
        Me.Label229.AutoSize = True
        Me.txbCloudWebdavPassword.Location = New System.Drawing.Point(8, 36)
        Me.txbCloudWebdavPassword.Size = New System.Drawing.Size(200, 20)
        Me.Label230.Location = New System.Drawing.Point(238, 36)
        Me.Label230.AutoSize = True
        Me.txbCloudWebdavUsername.Location = New System.Drawing.Point(468, 36)
        Me.txbCloudWebdavUsername.Size = New System.Drawing.Size(200, 20)
        Me.Label231.Location = New System.Drawing.Point(698, 36)
        Me.Label231.AutoSize = True
        Me.chbCloudWebdavEnabled.Location = New System.Drawing.Point(8, 64)
        Me.chbCloudWebdavEnabled.AutoSize = True
        Me.chbJustMoveInputfileToOutputfolder.Location = New System.Drawing.Point(238, 64)
        Me.chbJustMoveInputfileToOutputfolder.AutoSize = True
        Me.Label233.Location = New System.Drawing.Point(468, 64)
        Me.Label233.AutoSize = True
        Me.pnlElneLin.Location = New System.Drawing.Point(65, 0)
        Me.pnlElneLin.Size = New System.Drawing.Size(954, 656)
        Me.pnlElneLin.AutoScroll = True
        Me.chbDAenabled.Location = New System.Drawing.Point(8, 8)
        Me.chbDAenabled.AutoSize = True
        Me.balken25.Location = New System.Drawing.Point(55, 525)
        Me.balken25.Size = New System.Drawing.Size(4, 48)
        Me.balken25.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.balken25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox25.Location = New System.Drawing.Point(5, 525)
        Me.PictureBox25.Size = New System.Drawing.Size(48, 48)
        Me.PictureBox25.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox25.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chbScaleImageEnabled.Location = New System.Drawing.Point(238, 8)
        Me.chbScaleImageEnabled.AutoSize = True
        Me.Label238.Location = New System.Drawing.Point(468, 8)
        Me.Label238.AutoSize = True
        Me.txbScaleImageWidthThreshold.Location = New System.Drawing.Point(698, 8)
        Me.txbScaleImageWidthThreshold.Size = New System.Drawing.Size(200, 20)
        Me.txbScaleImageHeightTarget.Location = New System.Drawing.Point(8, 36)
        Me.txbScaleImageHeightTarget.Size = New System.Drawing.Size(200, 20)
        Me.Label236.Location = New System.Drawing.Point(238, 36)
        Me.Label236.AutoSize = True
        Me.Label239.Location = New System.Drawing.Point(468, 36)
        Me.Label239.AutoSize = True
        Me.txbScaleImageHeightThreshold.Location = New System.Drawing.Point(698, 36)
        Me.txbScaleImageHeightThreshold.Size = New System.Drawing.Size(200, 20)
        Me.txbScaleImageWidthTarget.Location = New System.Drawing.Point(8, 64)
        Me.txbScaleImageWidthTarget.Size = New System.Drawing.Size(200, 20)
        Me.Label237.Location = New System.Drawing.Point(238, 64)
        Me.Label237.AutoSize = True
        Me.Label235.Location = New System.Drawing.Point(468, 64)
        Me.Label235.AutoSize = True
        Me.ddlScaleImageInterpolation.Location = New System.Drawing.Point(698, 64)
        Me.ddlScaleImageInterpolation.Size = New System.Drawing.Size(200, 21)
        Me.Label240.Location = New System.Drawing.Point(8, 92)
        Me.Label240.AutoSize = True
        Me.TabControl6.Location = New System.Drawing.Point(8, 324)
        Me.TabControl6.Size = New System.Drawing.Size(938, 130)
        Me.tabImageEnhancementBasic.AutoScroll = True
        Me.tabImageEnhancementScaleImages.AutoScroll = True
        Me.tabImageEnhancementRemoveColors.AutoScroll = True
        Me.Label164.Location = New System.Drawing.Point(8, 8)
        Me.Label164.AutoSize = True
        Me.Label246.Location = New System.Drawing.Point(238, 8)
        Me.Label246.AutoSize = True
        Me.Label245.Location = New System.Drawing.Point(468, 8)
        Me.Label245.AutoSize = True
        Me.Label244.Location = New System.Drawing.Point(698, 8)
        Me.Label244.AutoSize = True
        Me.Label243.Location = New System.Drawing.Point(8, 36)
        Me.Label243.AutoSize = True
        Me.Label242.Location = New System.Drawing.Point(238, 36)
        Me.Label242.AutoSize = True
        Me.Label241.Location = New System.Drawing.Point(468, 36)
        Me.Label241.AutoSize = True
        Me.txbScaleImageResolution.Location = New System.Drawing.Point(698, 36)
        Me.txbScaleImageResolution.Size = New System.Drawing.Size(200, 20)
        Me.Label249.Location = New System.Drawing.Point(8, 64)
        Me.Label249.AutoSize = True
        Me.lblEnt2.Location = New System.Drawing.Point(238, 64)
        Me.lblEnt2.AutoSize = True
        Me.chbTMActive.Location = New System.Drawing.Point(468, 64)
        Me.chbTMActive.AutoSize = True
        Me.TabControl7.Location = New System.Drawing.Point(8, 100)
        Me.TabControl7.Size = New System.Drawing.Size(938, 382)
        Me.TabNewTM.AutoScroll = True
        Me.txbTemplateManagerTemplateDB.Location = New System.Drawing.Point(8, 8)
        Me.txbTemplateManagerTemplateDB.Size = New System.Drawing.Size(200, 20)
        Me.Label250.Location = New System.Drawing.Point(238, 8)
        Me.Label250.AutoSize = True
        Me.chbTemplateManagerNutzen.Location = New System.Drawing.Point(468, 8)
        Me.chbTemplateManagerNutzen.AutoSize = True
        Me.TabOldTM.AutoScroll = True
        Me.Label101.Location = New System.Drawing.Point(8, 8)
        Me.Label101.AutoSize = True
        Me.DataGridView1.Location = New System.Drawing.Point(8, 100)
        Me.DataGridView1.Size = New System.Drawing.Size(680, 200)
        Me.txbTemplateManagerTrainingspfad.Location = New System.Drawing.Point(238, 8)
        Me.txbTemplateManagerTrainingspfad.Size = New System.Drawing.Size(200, 20)
        Me.Label254.Location = New System.Drawing.Point(468, 8)
        Me.Label254.AutoSize = True
        Me.txbTemplateManagerMinimumConfidence.Location = New System.Drawing.Point(698, 8)
        Me.txbTemplateManagerMinimumConfidence.Size = New System.Drawing.Size(200, 20)
        Me.Label253.Location = New System.Drawing.Point(8, 36)
        Me.Label253.AutoSize = True
        Me.txbTemplateManagerImageDB.Location = New System.Drawing.Point(238, 36)
        Me.txbTemplateManagerImageDB.Size = New System.Drawing.Size(200, 20)
        Me.Label252.Location = New System.Drawing.Point(468, 36)
        Me.Label252.AutoSize = True
        Me.txbTemplateManagerDoctypeDB.Location = New System.Drawing.Point(698, 36)
        Me.txbTemplateManagerDoctypeDB.Size = New System.Drawing.Size(200, 20)
        Me.Label251.Location = New System.Drawing.Point(8, 64)
        Me.Label251.AutoSize = True
        Me.txbTemplateManagerEmail.Location = New System.Drawing.Point(238, 64)
        Me.txbTemplateManagerEmail.Size = New System.Drawing.Size(200, 20)
        Me.Label255.Location = New System.Drawing.Point(468, 64)
        Me.Label255.AutoSize = True
        Me.pcbStartTemplateManager.Location = New System.Drawing.Point(698, 64)
        Me.pcbStartTemplateManager.Size = New System.Drawing.Size(48, 48)
        Me.pcbStartTemplateManager.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pcbStartTemplateManager.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tabPdfSecurity.AutoScroll = True
        Me.chbPdfEncryptionCanModify.Location = New System.Drawing.Point(8, 8)
        Me.chbPdfEncryptionCanModify.AutoSize = True
        Me.chbPdfEncryptionCanPrint.Location = New System.Drawing.Point(238, 8)
        Me.chbPdfEncryptionCanPrint.AutoSize = True
        Me.txbPdfEncryptionOwnerPass.Location = New System.Drawing.Point(468, 8)
        Me.txbPdfEncryptionOwnerPass.Size = New System.Drawing.Size(200, 20)
        Me.chbPdfEncryptionCanCopy.Location = New System.Drawing.Point(698, 8)
        Me.chbPdfEncryptionCanCopy.AutoSize = True
        Me.Label257.Location = New System.Drawing.Point(8, 36)
        Me.Label257.AutoSize = True
        Me.txbPdfEncryptionUserPass.Location = New System.Drawing.Point(238, 36)
        Me.txbPdfEncryptionUserPass.Size = New System.Drawing.Size(200, 20)
        Me.Label256.Location = New System.Drawing.Point(468, 36)
        Me.Label256.AutoSize = True
        Me.chbPdfEncryptionEnabled.Location = New System.Drawing.Point(698, 36)
        Me.chbPdfEncryptionEnabled.AutoSize = True
        Me.chbPdfEncryptionCanFillFields.Location = New System.Drawing.Point(8, 64)
        Me.chbPdfEncryptionCanFillFields.AutoSize = True
        Me.chbPdfEncryptionCanAddNotes.Location = New System.Drawing.Point(238, 64)
        Me.chbPdfEncryptionCanAddNotes.AutoSize = True
        Me.chbPdfEncryptionCanAssemble.Location = New System.Drawing.Point(468, 64)
        Me.chbPdfEncryptionCanAssemble.AutoSize = True
        Me.chbPdfEncryptionCanCopyAccess.Location = New System.Drawing.Point(698, 64)
        Me.chbPdfEncryptionCanCopyAccess.AutoSize = True
        Me.chbPdfEncryptionCanPrintFull.Location = New System.Drawing.Point(8, 92)
        Me.chbPdfEncryptionCanPrintFull.AutoSize = True
        Me.lblTifCompression.Location = New System.Drawing.Point(238, 92)
        Me.lblTifCompression.AutoSize = True
        Me.ddlTifCompression.Location = New System.Drawing.Point(468, 92)
        Me.ddlTifCompression.Size = New System.Drawing.Size(200, 21)
        Me.chbAddMetafileToEmailAsAttachment.Location = New System.Drawing.Point(698, 92)
        Me.chbAddMetafileToEmailAsAttachment.AutoSize = True
        Me.chbPdfAdvancedImageCompressionColorDetection.Location = New System.Drawing.Point(8, 120)
        Me.chbPdfAdvancedImageCompressionColorDetection.AutoSize = True
        Me.TabPage21.AutoScroll = True
        Me.Label258.Location = New System.Drawing.Point(8, 8)
        Me.Label258.AutoSize = True
        Me.Label260.Location = New System.Drawing.Point(238, 8)
        Me.Label260.AutoSize = True
        Me.txbBC1IsJobSplitterValue.Location = New System.Drawing.Point(468, 8)
        Me.txbBC1IsJobSplitterValue.Size = New System.Drawing.Size(200, 20)
        Me.Label261.Location = New System.Drawing.Point(698, 8)
        Me.Label261.AutoSize = True
        Me.txbBC2IsJobSplitterValue.Location = New System.Drawing.Point(8, 36)
        Me.txbBC2IsJobSplitterValue.Size = New System.Drawing.Size(200, 20)
        Me.Label262.Location = New System.Drawing.Point(238, 36)
        Me.Label262.AutoSize = True
        Me.txbBC3IsJobSplitterValue.Location = New System.Drawing.Point(468, 36)
        Me.txbBC3IsJobSplitterValue.Size = New System.Drawing.Size(200, 20)
        Me.Label263.Location = New System.Drawing.Point(698, 36)
        Me.Label263.AutoSize = True
        Me.txbBC4IsJobSplitterValue.Location = New System.Drawing.Point(8, 64)
        Me.txbBC4IsJobSplitterValue.Size = New System.Drawing.Size(200, 20)
        Me.Label264.Location = New System.Drawing.Point(238, 64)
        Me.Label264.AutoSize = True
        Me.txbBC5IsJobSplitterValue.Location = New System.Drawing.Point(468, 64)
        Me.txbBC5IsJobSplitterValue.Size = New System.Drawing.Size(200, 20)
        Me.Label265.Location = New System.Drawing.Point(698, 64)
        Me.Label265.AutoSize = True
        Me.txbBC6IsJobSplitterValue.Location = New System.Drawing.Point(8, 92)
        Me.txbBC6IsJobSplitterValue.Size = New System.Drawing.Size(200, 20)
        Me.Label266.Location = New System.Drawing.Point(238, 92)
        Me.Label266.AutoSize = True
        Me.txbZUGFeRD_Profil.Location = New System.Drawing.Point(468, 92)
        Me.txbZUGFeRD_Profil.Size = New System.Drawing.Size(200, 20)
        Me.chbZUGFeRD.Location = New System.Drawing.Point(698, 92)
        Me.chbZUGFeRD.AutoSize = True
        Me.Label267.Location = New System.Drawing.Point(8, 120)
        Me.Label267.AutoSize = True
        Me.txbEmbeddFileEmbeddedFilename.Location = New System.Drawing.Point(238, 120)
        Me.txbEmbeddFileEmbeddedFilename.Size = New System.Drawing.Size(200, 20)
        Me.Label268.Location = New System.Drawing.Point(468, 120)
        Me.Label268.AutoSize = True
        Me.txbEmbeddFileExtension.Location = New System.Drawing.Point(698, 120)
        Me.txbEmbeddFileExtension.Size = New System.Drawing.Size(200, 20)
        Me.chbNoSecondMetafileIfScanToExistingPDF.Location = New System.Drawing.Point(8, 148)
        Me.chbNoSecondMetafileIfScanToExistingPDF.AutoSize = True
        Me.chbConvertXmlToPDFDeleteXml.Location = New System.Drawing.Point(238, 148)
        Me.chbConvertXmlToPDFDeleteXml.AutoSize = True
        Me.chbEmbeddFileInPdf.Location = New System.Drawing.Point(468, 148)
        Me.chbEmbeddFileInPdf.AutoSize = True
        Me.chbEmbeddFileDeleteAfter.Location = New System.Drawing.Point(698, 148)
        Me.chbEmbeddFileDeleteAfter.AutoSize = True
        Me.Label269.Location = New System.Drawing.Point(8, 176)
        Me.Label269.AutoSize = True
        Me.txbHelperBCConvert1bppTreshold.Location = New System.Drawing.Point(238, 176)
        Me.txbHelperBCConvert1bppTreshold.Size = New System.Drawing.Size(200, 20)
        Me.Label270.Location = New System.Drawing.Point(468, 176)
        Me.Label270.AutoSize = True
        Me.txbLDAPHomeDirExchange.Location = New System.Drawing.Point(698, 176)
        Me.txbLDAPHomeDirExchange.Size = New System.Drawing.Size(200, 20)
        Me.chbWriteXmlCopy.Location = New System.Drawing.Point(8, 204)
        Me.chbWriteXmlCopy.AutoSize = True
        Me.chbBC6IsJobSplitter.Location = New System.Drawing.Point(238, 204)
        Me.chbBC6IsJobSplitter.AutoSize = True
        Me.chbBC5IsJobSplitter.Location = New System.Drawing.Point(468, 204)
        Me.chbBC5IsJobSplitter.AutoSize = True
        Me.chbBC4IsJobSplitter.Location = New System.Drawing.Point(698, 204)
        Me.chbBC4IsJobSplitter.AutoSize = True
        Me.chbBC3IsJobSplitter.Location = New System.Drawing.Point(8, 232)
        Me.chbBC3IsJobSplitter.AutoSize = True
        Me.chbBC2IsJobSplitter.Location = New System.Drawing.Point(238, 232)
        Me.chbBC2IsJobSplitter.AutoSize = True
        Me.chbBC1IsJobSplitter.Location = New System.Drawing.Point(468, 232)
        Me.chbBC1IsJobSplitter.AutoSize = True
        Me.chbDeleteOrgFilepathAfterProcess.Location = New System.Drawing.Point(698, 232)
        Me.chbDeleteOrgFilepathAfterProcess.AutoSize = True
        Me.chbTheTextInEmailBody.Location = New System.Drawing.Point(8, 260)
        Me.chbTheTextInEmailBody.AutoSize = True
        Me.chbWriteMetaDateToPDF.Location = New System.Drawing.Point(238, 260)
        Me.chbWriteMetaDateToPDF.AutoSize = True
        Me.chbReadDatamatrixOnLastPage.Location = New System.Drawing.Point(468, 260)
        Me.chbReadDatamatrixOnLastPage.AutoSize = True
        Me.chbSAPExportfileANSI.Location = New System.Drawing.Point(698, 260)
        Me.chbSAPExportfileANSI.AutoSize = True
        Me.chbSwissQr.Location = New System.Drawing.Point(8, 288)
        Me.chbSwissQr.AutoSize = True
        Me.btnTMPath1.Location = New System.Drawing.Point(238, 288)
        Me.btnTMPath1.Size = New System.Drawing.Size(100, 23)
        Me.btnTMPath4.Location = New System.Drawing.Point(468, 288)
        Me.btnTMPath4.Size = New System.Drawing.Size(100, 23)
        Me.btnTMPath3.Location = New System.Drawing.Point(698, 288)
        Me.btnTMPath3.Size = New System.Drawing.Size(100, 23)
        Me.btnTMPath2.Location = New System.Drawing.Point(8, 316)
        Me.btnTMPath2.Size = New System.Drawing.Size(100, 23)
        Me.lblLDAPAdditionalField.Location = New System.Drawing.Point(238, 316)
        Me.lblLDAPAdditionalField.AutoSize = True
        Me.txbLDAPAdditionalField.Location = New System.Drawing.Point(468, 316)
        Me.txbLDAPAdditionalField.Size = New System.Drawing.Size(200, 20)
        Me.TabPage22.AutoScroll = True
        Me.btnSelectWatchedFolder.Location = New System.Drawing.Point(8, 8)
        Me.btnSelectWatchedFolder.Size = New System.Drawing.Size(100, 23)
        Me.txbWatchedFolderToAdd.Location = New System.Drawing.Point(238, 8)
        Me.txbWatchedFolderToAdd.Size = New System.Drawing.Size(200, 20)
        Me.Label259.Location = New System.Drawing.Point(468, 8)
        Me.Label259.AutoSize = True
        Me.pcbDeleteWatchedFolder.Location = New System.Drawing.Point(698, 8)
        Me.pcbDeleteWatchedFolder.Size = New System.Drawing.Size(48, 48)
        Me.pcbDeleteWatchedFolder.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pcbDeleteWatchedFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pcbAddWatchedFolder.Location = New System.Drawing.Point(8, 36)
        Me.pcbAddWatchedFolder.Size = New System.Drawing.Size(48, 48)
        Me.pcbAddWatchedFolder.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.pcbAddWatchedFolder.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstWatchedFolder.Location = New System.Drawing.Point(8, 128)
        Me.lstWatchedFolder.Size = New System.Drawing.Size(440, 150)
        Me.Label271.Location = New System.Drawing.Point(238, 36)
        Me.Label271.AutoSize = True
        Me.lblPagesProcessed.Location = New System.Drawing.Point(8, 204)
        Me.lblPagesProcessed.AutoSize = True
        Me.Label273.Location = New System.Drawing.Point(468, 36)
        Me.Label273.AutoSize = True
        Me.Label272.Location = New System.Drawing.Point(698, 36)
        Me.Label272.AutoSize = True
        Me.ddlDocStoreBox.Location = New System.Drawing.Point(8, 64)
        Me.ddlDocStoreBox.Size = New System.Drawing.Size(200, 21)
        Me.ddlDocStoreRoom.Location = New System.Drawing.Point(238, 64)
        Me.ddlDocStoreRoom.Size = New System.Drawing.Size(200, 21)
        Me.ddlDocStoreDoctype.Location = New System.Drawing.Point(468, 64)
        Me.ddlDocStoreDoctype.Size = New System.Drawing.Size(200, 21)
        Me.Label274.Location = New System.Drawing.Point(698, 64)
        Me.Label274.AutoSize = True
        Me.txbDocstorePassword.Location = New System.Drawing.Point(8, 92)
        Me.txbDocstorePassword.Size = New System.Drawing.Size(200, 20)
        Me.txbDocstoreUsername.Location = New System.Drawing.Point(238, 92)
        Me.txbDocstoreUsername.Size = New System.Drawing.Size(200, 20)
        Me.TabPage23.AutoScroll = True
        Me.chbPDFUseMRCCompression.Location = New System.Drawing.Point(8, 8)
        Me.chbPDFUseMRCCompression.AutoSize = True
        Me.lblCompression.Location = New System.Drawing.Point(238, 8)
        Me.lblCompression.AutoSize = True
        Me.chbQualAllGray.Location = New System.Drawing.Point(468, 8)
        Me.chbQualAllGray.AutoSize = True
        Me.lblPack3.Location = New System.Drawing.Point(698, 8)
        Me.lblPack3.AutoSize = True
        Me.lblPack2.Location = New System.Drawing.Point(8, 36)
        Me.lblPack2.AutoSize = True
        Me.lblPack1.Location = New System.Drawing.Point(238, 36)
        Me.lblPack1.AutoSize = True
        Me.txbScaleFactor.Location = New System.Drawing.Point(468, 36)
        Me.txbScaleFactor.Size = New System.Drawing.Size(200, 20)
        Me.lblPackScale.Location = New System.Drawing.Point(698, 36)
        Me.lblPackScale.AutoSize = True
        Me.chbQualAllBW.Location = New System.Drawing.Point(8, 64)
        Me.chbQualAllBW.AutoSize = True
        Me.txbQualGray.Location = New System.Drawing.Point(238, 64)
        Me.txbQualGray.Size = New System.Drawing.Size(200, 20)
        Me.txbQualColor.Location = New System.Drawing.Point(468, 64)
        Me.txbQualColor.Size = New System.Drawing.Size(200, 20)
        Me.lblPackQualGray.Location = New System.Drawing.Point(698, 64)
        Me.lblPackQualGray.AutoSize = True
        Me.lblPackQualColor.Location = New System.Drawing.Point(8, 92)
        Me.lblPackQualColor.AutoSize = True
        Me.chbPackPDF.Location = New System.Drawing.Point(238, 92)
        Me.chbPackPDF.AutoSize = True
        Me.chbLanguageV6.Location = New System.Drawing.Point(8, 156)
        Me.chbLanguageV6.Size = New System.Drawing.Size(200, 94)
        Me.lblOcrLanguanges.Location = New System.Drawing.Point(468, 92)
        Me.lblOcrLanguanges.AutoSize = True
        Me.chbFaxDeleteProcessedFileAfterFax.Location = New System.Drawing.Point(698, 92)
        Me.chbFaxDeleteProcessedFileAfterFax.AutoSize = True
        Me.chbExtendMetadataFileIfExists.Location = New System.Drawing.Point(8, 120)
        Me.chbExtendMetadataFileIfExists.AutoSize = True
        Me.chbOverwriteMetadataFileIfExists.Location = New System.Drawing.Point(238, 120)
        Me.chbOverwriteMetadataFileIfExists.AutoSize = True
        Me.pnlIpaMetadata.Location = New System.Drawing.Point(8, 548)
        Me.pnlIpaMetadata.Size = New System.Drawing.Size(928, 44)
        Me.pnlIpaMetadata.AutoScroll = True
        Me.ddlIPAMetadataSelector.Location = New System.Drawing.Point(8, 8)
        Me.ddlIPAMetadataSelector.Size = New System.Drawing.Size(200, 21)
        Me.txbIPAMetadataSelector.Location = New System.Drawing.Point(238, 8)
        Me.txbIPAMetadataSelector.Size = New System.Drawing.Size(200, 20)
        Me.TabPage10.AutoScroll = True
        Me.chbToccoStoreInTocco.Location = New System.Drawing.Point(8, 8)
        Me.chbToccoStoreInTocco.AutoSize = True
        Me.txbToccoXBusinessHeader.Location = New System.Drawing.Point(238, 8)
        Me.txbToccoXBusinessHeader.Size = New System.Drawing.Size(200, 20)
        Me.Label34.Location = New System.Drawing.Point(468, 8)
        Me.Label34.AutoSize = True
        Me.txbToccoUrl.Location = New System.Drawing.Point(698, 8)
        Me.txbToccoUrl.Size = New System.Drawing.Size(200, 20)
        Me.Label234.Location = New System.Drawing.Point(8, 36)
        Me.Label234.AutoSize = True
        Me.txbToccoApiKey.Location = New System.Drawing.Point(238, 36)
        Me.txbToccoApiKey.Size = New System.Drawing.Size(200, 20)
        Me.Label247.Location = New System.Drawing.Point(468, 36)
        Me.Label247.AutoSize = True
        Me.txbToccoUser.Location = New System.Drawing.Point(698, 36)
        Me.txbToccoUser.Size = New System.Drawing.Size(200, 20)
        Me.Label248.Location = New System.Drawing.Point(8, 64)
        Me.Label248.AutoSize = True
        Me.btnToccoTestConnection.Location = New System.Drawing.Point(238, 64)
        Me.btnToccoTestConnection.Size = New System.Drawing.Size(100, 23)
        Me.txbToccoInfoMail.Location = New System.Drawing.Point(468, 64)
        Me.txbToccoInfoMail.Size = New System.Drawing.Size(200, 20)
        Me.Label275.Location = New System.Drawing.Point(698, 64)
        Me.Label275.AutoSize = True
        Me.TabPage24.AutoScroll = True
        Me.txbVitecInfoMail.Location = New System.Drawing.Point(8, 8)
        Me.txbVitecInfoMail.Size = New System.Drawing.Size(200, 20)
        Me.Label276.Location = New System.Drawing.Point(238, 8)
        Me.Label276.AutoSize = True
        Me.chbVitecStoreInVitec.Location = New System.Drawing.Point(468, 8)
        Me.chbVitecStoreInVitec.AutoSize = True
        Me.Label277.Location = New System.Drawing.Point(698, 8)
        Me.Label277.AutoSize = True
        Me.txbVitecUrl.Location = New System.Drawing.Point(8, 36)
        Me.txbVitecUrl.Size = New System.Drawing.Size(200, 20)
        Me.Label278.Location = New System.Drawing.Point(238, 36)
        Me.Label278.AutoSize = True
        Me.txbVitecPass.Location = New System.Drawing.Point(468, 36)
        Me.txbVitecPass.Size = New System.Drawing.Size(200, 20)
        Me.Label279.Location = New System.Drawing.Point(698, 36)
        Me.Label279.AutoSize = True
        Me.txbVitecUser.Location = New System.Drawing.Point(8, 64)
        Me.txbVitecUser.Size = New System.Drawing.Size(200, 20)
        Me.Label280.Location = New System.Drawing.Point(238, 64)
        Me.Label280.AutoSize = True
        Me.chbVitecAdvertise.Location = New System.Drawing.Point(468, 64)
        Me.chbVitecAdvertise.AutoSize = True
        Me.lblTifRes2.Location = New System.Drawing.Point(698, 64)
        Me.lblTifRes2.AutoSize = True
        Me.lblTifRes1.Location = New System.Drawing.Point(8, 92)
        Me.lblTifRes1.AutoSize = True
        Me.ddlDPIConvert2TIF.Location = New System.Drawing.Point(238, 92)
        Me.ddlDPIConvert2TIF.Size = New System.Drawing.Size(200, 21)
        Me.txbToccoResourcePk.Location = New System.Drawing.Point(468, 92)
        Me.txbToccoResourcePk.Size = New System.Drawing.Size(200, 20)
        Me.Label123.Location = New System.Drawing.Point(698, 92)
        Me.Label123.AutoSize = True
        Me.TabPage25.AutoScroll = True
        Me.btnOmrTemplateCreator.Location = New System.Drawing.Point(8, 8)
        Me.btnOmrTemplateCreator.Size = New System.Drawing.Size(100, 23)
        Me.Label281.Location = New System.Drawing.Point(238, 8)
        Me.Label281.AutoSize = True
        Me.Label169.Location = New System.Drawing.Point(468, 8)
        Me.Label169.AutoSize = True
        Me.txbOmrCsvFilePath.Location = New System.Drawing.Point(698, 8)
        Me.txbOmrCsvFilePath.Size = New System.Drawing.Size(200, 20)
        Me.Label282.Location = New System.Drawing.Point(8, 36)
        Me.Label282.AutoSize = True
        Me.lblEnt6.Location = New System.Drawing.Point(238, 36)
        Me.lblEnt6.AutoSize = True
        Me.TabPage26.AutoScroll = True
        Me.btnOneDriveCreateAccessToken.Location = New System.Drawing.Point(8, 8)
        Me.btnOneDriveCreateAccessToken.Size = New System.Drawing.Size(100, 23)
        Me.txbOneDriveClientID.Location = New System.Drawing.Point(238, 8)
        Me.txbOneDriveClientID.Size = New System.Drawing.Size(200, 20)
        Me.Label283.Location = New System.Drawing.Point(468, 8)
        Me.Label283.AutoSize = True
        Me.txbOneDrivePath.Location = New System.Drawing.Point(698, 8)
        Me.txbOneDrivePath.Size = New System.Drawing.Size(200, 20)
        Me.Label285.Location = New System.Drawing.Point(8, 36)
        Me.Label285.AutoSize = True
        Me.txbOneDriveSecretValue.Location = New System.Drawing.Point(238, 36)
        Me.txbOneDriveSecretValue.Size = New System.Drawing.Size(200, 20)
        Me.Label284.Location = New System.Drawing.Point(468, 36)
        Me.Label284.AutoSize = True
        Me.txbOneDriveMsGraphAzureAdJson.Location = New System.Drawing.Point(698, 36)
        Me.txbOneDriveMsGraphAzureAdJson.Size = New System.Drawing.Size(200, 20)
        Me.chbOneDriveActive.Location = New System.Drawing.Point(8, 64)
        Me.chbOneDriveActive.AutoSize = True
        Me.Label286.Location = New System.Drawing.Point(238, 64)
        Me.Label286.AutoSize = True
        Me.Label287.Location = New System.Drawing.Point(468, 64)
        Me.Label287.AutoSize = True
        Me.ddlCloudOneDriveVariablesFilename.Location = New System.Drawing.Point(698, 64)
        Me.ddlCloudOneDriveVariablesFilename.Size = New System.Drawing.Size(200, 21)
        Me.Label137.Location = New System.Drawing.Point(8, 92)
        Me.Label137.AutoSize = True
        Me.chbWatchMailbox.Location = New System.Drawing.Point(238, 92)
        Me.chbWatchMailbox.AutoSize = True
        Me.TabControl8.Location = New System.Drawing.Point(8, 72)
        Me.TabControl8.Size = New System.Drawing.Size(938, 186)
        Me.TabPage27.AutoScroll = True
        Me.Label136.Location = New System.Drawing.Point(8, 8)
        Me.Label136.AutoSize = True
        Me.txbCheckMailEveryXSeconds.Location = New System.Drawing.Point(238, 8)
        Me.txbCheckMailEveryXSeconds.Size = New System.Drawing.Size(200, 20)
        Me.Label135.Location = New System.Drawing.Point(468, 8)
        Me.Label135.AutoSize = True
        Me.Label134.Location = New System.Drawing.Point(698, 8)
        Me.Label134.AutoSize = True
        Me.btnTestMailSettings.Location = New System.Drawing.Point(8, 36)
        Me.btnTestMailSettings.Size = New System.Drawing.Size(100, 23)
        Me.ddlServertyp.Location = New System.Drawing.Point(238, 36)
        Me.ddlServertyp.Size = New System.Drawing.Size(200, 21)
        Me.Label129.Location = New System.Drawing.Point(468, 36)
        Me.Label129.AutoSize = True
        Me.chbSSL.Location = New System.Drawing.Point(698, 36)
        Me.chbSSL.AutoSize = True
        Me.Label131.Location = New System.Drawing.Point(8, 64)
        Me.Label131.AutoSize = True
        Me.txbPass.Location = New System.Drawing.Point(238, 64)
        Me.txbPass.Size = New System.Drawing.Size(200, 20)
        Me.Label132.Location = New System.Drawing.Point(468, 64)
        Me.Label132.AutoSize = True
        Me.txbUser.Location = New System.Drawing.Point(698, 64)
        Me.txbUser.Size = New System.Drawing.Size(200, 20)
        Me.Label133.Location = New System.Drawing.Point(8, 92)
        Me.Label133.AutoSize = True
        Me.txbMailServer.Location = New System.Drawing.Point(238, 92)
        Me.txbMailServer.Size = New System.Drawing.Size(200, 20)
        Me.TabPage28.AutoScroll = True
        Me.TabPage29.AutoScroll = True
        Me.Label157.Location = New System.Drawing.Point(8, 8)
        Me.Label157.AutoSize = True
        Me.txbEmailAttachmentMinimumSize.Location = New System.Drawing.Point(238, 8)
        Me.txbEmailAttachmentMinimumSize.Size = New System.Drawing.Size(200, 20)
        Me.Label158.Location = New System.Drawing.Point(468, 8)
        Me.Label158.AutoSize = True
        Me.chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted.Location = New System.Drawing.Point(698, 8)
        Me.chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(8, 36)
        Me.Label29.AutoSize = True
        Me.txbChangeEmailSubjectTo.Location = New System.Drawing.Point(238, 36)
        Me.txbChangeEmailSubjectTo.Size = New System.Drawing.Size(200, 20)
        Me.ddlChangeEmailSubjectTo.Location = New System.Drawing.Point(468, 36)
        Me.ddlChangeEmailSubjectTo.Size = New System.Drawing.Size(200, 21)
        Me.lblIMAPFolder.Location = New System.Drawing.Point(698, 36)
        Me.lblIMAPFolder.AutoSize = True
        Me.txbEmailImapMoveToFolder.Location = New System.Drawing.Point(8, 64)
        Me.txbEmailImapMoveToFolder.Size = New System.Drawing.Size(200, 20)
        Me.Label215.Location = New System.Drawing.Point(238, 64)
        Me.Label215.AutoSize = True
        Me.txbEmailSaveAttachmentsInSeperateFolderName.Location = New System.Drawing.Point(468, 64)
        Me.txbEmailSaveAttachmentsInSeperateFolderName.Size = New System.Drawing.Size(200, 20)
        Me.ddlVarEmailSaveAttachmentsInSeperateFolderName.Location = New System.Drawing.Point(698, 64)
        Me.ddlVarEmailSaveAttachmentsInSeperateFolderName.Size = New System.Drawing.Size(200, 21)
        Me.chbEmailSaveAttachmentsInSeperateFolder.Location = New System.Drawing.Point(8, 92)
        Me.chbEmailSaveAttachmentsInSeperateFolder.AutoSize = True
        Me.chbAttachMailbodyToFile.Location = New System.Drawing.Point(238, 92)
        Me.chbAttachMailbodyToFile.AutoSize = True
        Me.chbGetAlsoBodyOfEmail.Location = New System.Drawing.Point(468, 92)
        Me.chbGetAlsoBodyOfEmail.AutoSize = True
        Me.chbDeleteMailAfterProcess.Location = New System.Drawing.Point(698, 92)
        Me.chbDeleteMailAfterProcess.AutoSize = True
        Me.chbEmailExtFilter_activ.Location = New System.Drawing.Point(8, 120)
        Me.chbEmailExtFilter_activ.AutoSize = True
        Me.pnlEmailExtFilter.Location = New System.Drawing.Point(8, 266)
        Me.pnlEmailExtFilter.Size = New System.Drawing.Size(928, 156)
        Me.pnlEmailExtFilter.AutoScroll = True
        Me.Label294.Location = New System.Drawing.Point(8, 8)
        Me.Label294.AutoSize = True
        Me.Label293.Location = New System.Drawing.Point(238, 8)
        Me.Label293.AutoSize = True
        Me.Label292.Location = New System.Drawing.Point(468, 8)
        Me.Label292.AutoSize = True
        Me.txbEmailExtFilter_RefusedBody.Location = New System.Drawing.Point(698, 8)
        Me.txbEmailExtFilter_RefusedBody.Size = New System.Drawing.Size(200, 20)
        Me.Label291.Location = New System.Drawing.Point(8, 36)
        Me.Label291.AutoSize = True
        Me.txbEmailExtFilter_RefusedSubject.Location = New System.Drawing.Point(238, 36)
        Me.txbEmailExtFilter_RefusedSubject.Size = New System.Drawing.Size(200, 20)
        Me.chbEmailExtFilter_SendRefusedBackToSender.Location = New System.Drawing.Point(468, 36)
        Me.chbEmailExtFilter_SendRefusedBackToSender.AutoSize = True
        Me.Label290.Location = New System.Drawing.Point(698, 36)
        Me.Label290.AutoSize = True
        Me.Label289.Location = New System.Drawing.Point(8, 64)
        Me.Label289.AutoSize = True
        Me.txbEmailExtFilter_AddEmailsForRefused.Location = New System.Drawing.Point(238, 64)
        Me.txbEmailExtFilter_AddEmailsForRefused.Size = New System.Drawing.Size(200, 20)
        Me.Label288.Location = New System.Drawing.Point(468, 64)
        Me.Label288.AutoSize = True
        Me.txbEmailExtFilter_WhitelistFormats.Location = New System.Drawing.Point(698, 64)
        Me.txbEmailExtFilter_WhitelistFormats.Size = New System.Drawing.Size(200, 20)
        Me.txbEmailExtFilter_AllowedFormats.Location = New System.Drawing.Point(8, 92)
        Me.txbEmailExtFilter_AllowedFormats.Size = New System.Drawing.Size(200, 20)
        Me.Label138.Location = New System.Drawing.Point(238, 92)
        Me.Label138.AutoSize = True
        Me.Label295.Location = New System.Drawing.Point(468, 92)
        Me.Label295.AutoSize = True
        Me.txbEmailExtFilter_MinNoAttachments.Location = New System.Drawing.Point(698, 92)
        Me.txbEmailExtFilter_MinNoAttachments.Size = New System.Drawing.Size(200, 20)
        Me.Label297.Location = New System.Drawing.Point(8, 120)
        Me.Label297.AutoSize = True
        Me.Label296.Location = New System.Drawing.Point(238, 120)
        Me.Label296.AutoSize = True
        Me.txbEmailExtFilter_MaxNoAttachments.Location = New System.Drawing.Point(468, 120)
        Me.txbEmailExtFilter_MaxNoAttachments.Size = New System.Drawing.Size(200, 20)
        Me.TabControl9.Location = New System.Drawing.Point(8, 350)
        Me.TabControl9.Size = New System.Drawing.Size(938, 298)
        Me.TabPage30.AutoScroll = True
        Me.TabPage31.AutoScroll = True
        Me.txbGetEmailsInProcessO365OAuthToken.Location = New System.Drawing.Point(8, 8)
        Me.txbGetEmailsInProcessO365OAuthToken.Size = New System.Drawing.Size(200, 20)
        Me.Label298.Location = New System.Drawing.Point(238, 8)
        Me.Label298.AutoSize = True
        Me.btnGetEmailsInProcessO365OAuthSignOut.Location = New System.Drawing.Point(468, 8)
        Me.btnGetEmailsInProcessO365OAuthSignOut.Size = New System.Drawing.Size(100, 23)
        Me.btnGetEmailsInProcessO365OAuthConnect.Location = New System.Drawing.Point(698, 8)
        Me.btnGetEmailsInProcessO365OAuthConnect.Size = New System.Drawing.Size(100, 23)
        Me.txbGetEmailsInProcessO365OAuthClientId.Location = New System.Drawing.Point(8, 36)
        Me.txbGetEmailsInProcessO365OAuthClientId.Size = New System.Drawing.Size(200, 20)
        Me.Label130.Location = New System.Drawing.Point(238, 36)
        Me.Label130.AutoSize = True
        Me.txbEmailExtFilter_SendBackInCaseProblematicSender.Location = New System.Drawing.Point(468, 36)
        Me.txbEmailExtFilter_SendBackInCaseProblematicSender.Size = New System.Drawing.Size(200, 20)
        Me.Label300.Location = New System.Drawing.Point(698, 36)
        Me.Label300.AutoSize = True
        Me.txbEmailExtFilter_ListOfProblematicSenders.Location = New System.Drawing.Point(8, 64)
        Me.txbEmailExtFilter_ListOfProblematicSenders.Size = New System.Drawing.Size(200, 20)
        Me.Label299.Location = New System.Drawing.Point(238, 64)
        Me.Label299.AutoSize = True
        Me.ddlDocStoreAkte.Location = New System.Drawing.Point(468, 64)
        Me.ddlDocStoreAkte.Size = New System.Drawing.Size(200, 21)
        Me.Label302.Location = New System.Drawing.Point(698, 64)
        Me.Label302.AutoSize = True
        Me.ddlDocStoreDataset.Location = New System.Drawing.Point(8, 92)
        Me.ddlDocStoreDataset.Size = New System.Drawing.Size(200, 21)
        Me.ddlDocStoreObject.Location = New System.Drawing.Point(238, 92)
        Me.ddlDocStoreObject.Size = New System.Drawing.Size(200, 21)
        Me.Label301.Location = New System.Drawing.Point(468, 92)
        Me.Label301.AutoSize = True
        Me.chbEmailSplitAttachment.Location = New System.Drawing.Point(698, 92)
        Me.chbEmailSplitAttachment.AutoSize = True
        Me.TabPage32.AutoScroll = True
        Me.txbEGeckoOrganisationunit.Location = New System.Drawing.Point(8, 8)
        Me.txbEGeckoOrganisationunit.Size = New System.Drawing.Size(200, 20)
        Me.Label303.Location = New System.Drawing.Point(238, 8)
        Me.Label303.AutoSize = True
        Me.chbEGeckoStoreInEGecko.Location = New System.Drawing.Point(468, 8)
        Me.chbEGeckoStoreInEGecko.AutoSize = True
        Me.txbEGeckoUri.Location = New System.Drawing.Point(698, 8)
        Me.txbEGeckoUri.Size = New System.Drawing.Size(200, 20)
        Me.Label305.Location = New System.Drawing.Point(8, 36)
        Me.Label305.AutoSize = True
        Me.txbEGeckoPassword.Location = New System.Drawing.Point(238, 36)
        Me.txbEGeckoPassword.Size = New System.Drawing.Size(200, 20)
        Me.Label306.Location = New System.Drawing.Point(468, 36)
        Me.Label306.AutoSize = True
        Me.txbEGeckoUsername.Location = New System.Drawing.Point(698, 36)
        Me.txbEGeckoUsername.Size = New System.Drawing.Size(200, 20)
        Me.Label307.Location = New System.Drawing.Point(8, 64)
        Me.Label307.AutoSize = True
        Me.chbFillAllBarcodesInDocument.Location = New System.Drawing.Point(238, 64)
        Me.chbFillAllBarcodesInDocument.AutoSize = True
        Me.TabPage33.AutoScroll = True
        Me.btnEfaliaTest.Location = New System.Drawing.Point(8, 8)
        Me.btnEfaliaTest.Size = New System.Drawing.Size(100, 23)
        Me.txbEfaliaBanetteId.Location = New System.Drawing.Point(238, 8)
        Me.txbEfaliaBanetteId.Size = New System.Drawing.Size(200, 20)
        Me.Label304.Location = New System.Drawing.Point(468, 8)
        Me.Label304.AutoSize = True
        Me.chbEfaliaActive.Location = New System.Drawing.Point(698, 8)
        Me.chbEfaliaActive.AutoSize = True
        Me.txbEfaliaUri.Location = New System.Drawing.Point(8, 36)
        Me.txbEfaliaUri.Size = New System.Drawing.Size(200, 20)
        Me.Label309.Location = New System.Drawing.Point(238, 36)
        Me.Label309.AutoSize = True
        Me.txbEfaliaPass.Location = New System.Drawing.Point(468, 36)
        Me.txbEfaliaPass.Size = New System.Drawing.Size(200, 20)
        Me.Label310.Location = New System.Drawing.Point(698, 36)
        Me.Label310.AutoSize = True
        Me.txbEfaliaUser.Location = New System.Drawing.Point(8, 64)
        Me.txbEfaliaUser.Size = New System.Drawing.Size(200, 20)
        Me.Label311.Location = New System.Drawing.Point(238, 64)
        Me.Label311.AutoSize = True
        Me.txbEfaliaGabaritId.Location = New System.Drawing.Point(468, 64)
        Me.txbEfaliaGabaritId.Size = New System.Drawing.Size(200, 20)
        Me.Label308.Location = New System.Drawing.Point(698, 64)
        Me.Label308.AutoSize = True
        Me.chbConvertXmlToPDF.Location = New System.Drawing.Point(8, 92)
        Me.chbConvertXmlToPDF.AutoSize = True
        Me.tbpKI.AutoScroll = True
        Me.TabControl10.Location = New System.Drawing.Point(8, 16)
        Me.TabControl10.Size = New System.Drawing.Size(938, 214)
        Me.tbpKiGenerelleEinstellungen.AutoScroll = True
        Me.tbpKiPrompt.AutoScroll = True
        Me.tbpKiBatchSplit.AutoScroll = True
        Me.ddlChatGptKiModell.Location = New System.Drawing.Point(8, 8)
        Me.ddlChatGptKiModell.Size = New System.Drawing.Size(200, 21)
        Me.Label314.Location = New System.Drawing.Point(238, 8)
        Me.Label314.AutoSize = True
        Me.txbChatGptWordLimit.Location = New System.Drawing.Point(468, 8)
        Me.txbChatGptWordLimit.Size = New System.Drawing.Size(200, 20)
        Me.Label313.Location = New System.Drawing.Point(698, 8)
        Me.Label313.AutoSize = True
        Me.txbChatGptTemperature.Location = New System.Drawing.Point(8, 36)
        Me.txbChatGptTemperature.Size = New System.Drawing.Size(200, 20)
        Me.Label312.Location = New System.Drawing.Point(238, 36)
        Me.Label312.AutoSize = True
        Me.chbChatGtpRecognizeDoctype.Location = New System.Drawing.Point(468, 36)
        Me.chbChatGtpRecognizeDoctype.AutoSize = True
        Me.linkChatGPTPrvacy.Location = New System.Drawing.Point(698, 36)
        Me.linkChatGPTPrvacy.AutoSize = True
        Me.chbChatGptAcceptPrivacy.Location = New System.Drawing.Point(8, 64)
        Me.chbChatGptAcceptPrivacy.AutoSize = True
        Me.btnTestChatGPT.Location = New System.Drawing.Point(238, 64)
        Me.btnTestChatGPT.Size = New System.Drawing.Size(100, 23)
        Me.txbChatGptPrompt.Location = New System.Drawing.Point(468, 64)
        Me.txbChatGptPrompt.Size = New System.Drawing.Size(200, 20)
        Me.Label318.Location = New System.Drawing.Point(698, 64)
        Me.Label318.AutoSize = True
        Me.Label322.Location = New System.Drawing.Point(8, 92)
        Me.Label322.AutoSize = True
        Me.chbAiBatchEnabled.Location = New System.Drawing.Point(238, 92)
        Me.chbAiBatchEnabled.AutoSize = True
        Me.txbAiBatchHoldVariables.Location = New System.Drawing.Point(468, 92)
        Me.txbAiBatchHoldVariables.Size = New System.Drawing.Size(200, 20)
        Me.Label315.Location = New System.Drawing.Point(698, 92)
        Me.Label315.AutoSize = True
        Me.Label316.Location = New System.Drawing.Point(8, 120)
        Me.Label316.AutoSize = True
        Me.txbAiBatchAdditionalInfo.Location = New System.Drawing.Point(238, 120)
        Me.txbAiBatchAdditionalInfo.Size = New System.Drawing.Size(200, 20)
        Me.btnAiBatchStoreFolder.Location = New System.Drawing.Point(468, 120)
        Me.btnAiBatchStoreFolder.Size = New System.Drawing.Size(100, 23)
        Me.Label317.Location = New System.Drawing.Point(698, 120)
        Me.Label317.AutoSize = True
        Me.txbAiBatchStoreFolder.Location = New System.Drawing.Point(8, 148)
        Me.txbAiBatchStoreFolder.Size = New System.Drawing.Size(200, 20)
        Me.chbEmailDownloadEmlMsg.Location = New System.Drawing.Point(238, 148)
        Me.chbEmailDownloadEmlMsg.AutoSize = True
        Me.TabControl11.Location = New System.Drawing.Point(8, 238)
        Me.TabControl11.Size = New System.Drawing.Size(938, 130)
        Me.tabEml.AutoScroll = True
        Me.tabAttachments.AutoScroll = True
        Me.Label319.Location = New System.Drawing.Point(8, 8)
        Me.Label319.AutoSize = True
        Me.lblAiCost.Location = New System.Drawing.Point(238, 8)
        Me.lblAiCost.AutoSize = True
        Me.lblAiBudget.Location = New System.Drawing.Point(468, 8)
        Me.lblAiBudget.AutoSize = True
        Me.Label320.Location = New System.Drawing.Point(698, 8)
        Me.Label320.AutoSize = True
        Me.tbpKiDocumentSplitting.AutoScroll = True
        Me.chbAiBatchSplit.Location = New System.Drawing.Point(8, 8)
        Me.chbAiBatchSplit.AutoSize = True
        Me.Label321.Location = New System.Drawing.Point(238, 8)
        Me.Label321.AutoSize = True
        Me.ddlChatGptKIAufgabe.Location = New System.Drawing.Point(468, 8)
        Me.ddlChatGptKIAufgabe.Size = New System.Drawing.Size(200, 21)
        Me.Label323.Location = New System.Drawing.Point(698, 8)
        Me.Label323.AutoSize = True
        Me.ddlGetEmailsInProcessSelectedImapFolder.Location = New System.Drawing.Point(8, 36)
        Me.ddlGetEmailsInProcessSelectedImapFolder.Size = New System.Drawing.Size(200, 21)
        Me.Label324.Location = New System.Drawing.Point(238, 36)
        Me.Label324.AutoSize = True
        Me.btnCloudSharePointTestConnection.Location = New System.Drawing.Point(468, 36)
        Me.btnCloudSharePointTestConnection.Size = New System.Drawing.Size(100, 23)
        Me.txbCloudSharePointTenantID.Location = New System.Drawing.Point(698, 36)
        Me.txbCloudSharePointTenantID.Size = New System.Drawing.Size(200, 20)
        Me.Label325.Location = New System.Drawing.Point(8, 64)
        Me.Label325.AutoSize = True
        Me.txbGetEmailsInProcessFrom.Location = New System.Drawing.Point(8, 120)
        Me.txbGetEmailsInProcessFrom.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessTo.Location = New System.Drawing.Point(238, 120)
        Me.txbGetEmailsInProcessTo.Size = New System.Drawing.Size(200, 20)
        Me.rdbGetEmailsInProcessNoEmailServerIMAP.Location = New System.Drawing.Point(468, 120)
        Me.rdbGetEmailsInProcessNoEmailServerIMAP.AutoSize = True
        Me.rdbGetEmailsInProcessUseIMAP.Location = New System.Drawing.Point(698, 120)
        Me.rdbGetEmailsInProcessUseIMAP.AutoSize = True
        Me.txbGetEmailsInProcessIMAPServer.Location = New System.Drawing.Point(8, 148)
        Me.txbGetEmailsInProcessIMAPServer.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessIMAPPort.Location = New System.Drawing.Point(238, 148)
        Me.txbGetEmailsInProcessIMAPPort.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessIMAPUsername.Location = New System.Drawing.Point(468, 148)
        Me.txbGetEmailsInProcessIMAPUsername.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessIMAPPassword.Location = New System.Drawing.Point(698, 148)
        Me.txbGetEmailsInProcessIMAPPassword.Size = New System.Drawing.Size(200, 20)
        Me.rdbGetEmailsInProcessUseOAUTH2.Location = New System.Drawing.Point(8, 176)
        Me.rdbGetEmailsInProcessUseOAUTH2.AutoSize = True
        Me.txbGetEmailsInProcessOAUTH2ClientID.Location = New System.Drawing.Point(238, 176)
        Me.txbGetEmailsInProcessOAUTH2ClientID.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessOAUTH2ClientSecret.Location = New System.Drawing.Point(468, 176)
        Me.txbGetEmailsInProcessOAUTH2ClientSecret.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessOAUTH2TenantID.Location = New System.Drawing.Point(698, 176)
        Me.txbGetEmailsInProcessOAUTH2TenantID.Size = New System.Drawing.Size(200, 20)
        Me.rdbGetEmailsInProcessNoEmailServerPOP3.Location = New System.Drawing.Point(8, 204)
        Me.rdbGetEmailsInProcessNoEmailServerPOP3.AutoSize = True
        Me.rdbGetEmailsInProcessUsePOP3.Location = New System.Drawing.Point(238, 204)
        Me.rdbGetEmailsInProcessUsePOP3.AutoSize = True
        Me.txbGetEmailsInProcessPOP3Server.Location = New System.Drawing.Point(468, 204)
        Me.txbGetEmailsInProcessPOP3Server.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessPOP3Port.Location = New System.Drawing.Point(698, 204)
        Me.txbGetEmailsInProcessPOP3Port.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessPOP3Username.Location = New System.Drawing.Point(8, 232)
        Me.txbGetEmailsInProcessPOP3Username.Size = New System.Drawing.Size(200, 20)
        Me.txbGetEmailsInProcessPOP3Password.Location = New System.Drawing.Point(238, 232)
        Me.txbGetEmailsInProcessPOP3Password.Size = New System.Drawing.Size(200, 20)
        Me.txbOpenApiKey.Location = New System.Drawing.Point(8, 8)
        Me.txbOpenApiKey.Size = New System.Drawing.Size(200, 20)
        Me.DateiToolStripMenuItem.Text = "Datei"
        Me.BeendenToolStripMenuItem.Text = "Beenden"
        Me.tbpEingabe.Text = "Eingabe"
        Me.tbpProzess.Text = "Prozess"
        Me.tbpAusgabe.Text = "Ausgabe"
        Me.VersionsinfoToolStripMenuItem.Text = "Versionsinfo"
        Me.HilfeToolStripMenuItem.Text = "Hilfe"
        Me.IchHabeEineFrageRufenSieMichZurückToolStripMenuItem.Text = "Ich Habe Eine Frage Rufen Sie Mich Zurück"
        Me.RemotesupporttoolStartenToolStripMenuItem.Text = "Remotesupporttool Starten"
        Me.GenerelleEinstellungenToolStripMenuItem.Text = "Generelle Einstellungen"
        Me.SMTPServerToolStripMenuItem.Text = "SMTP Server"
        Me.RegistrierungToolStripMenuItem.Text = "Registrierung"
        Me.DocumentTesterToolStripMenuItem.Text = "Document Tester"
        Me.BarcodepageGeneratorToolStripMenuItem.Text = "Barcodepage Generator"
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage2.Text = "TabPage2"
        Me.TabPage3.Text = "TabPage3"
        Me.TabPage4.Text = "TabPage4"
        Me.TabPage5.Text = "TabPage5"
        Me.TabPage6.Text = "TabPage6"
        Me.TabPage7.Text = "TabPage7"
        Me.TabPage8.Text = "TabPage8"
        Me.ViewLogfileToolStripMenuItem.Text = "View Logfile"
        Me.DeactivateSecurityForLoopsToolStripMenuItem.Text = "Deactivate Security For Loops"
        Me.DeleteLogfileDailyAt1amToolStripMenuItem.Text = "Delete Logfile Daily At1am"
        Me.CheckForUpdatesInternetConnectionRequiredToolStripMenuItem.Text = "Check For Updates Internet Connection Required"
        Me.LoadBalancingToolStripMenuItem.Text = "Load Balancing"
        Me.ThisIsAMasterServerToolStripMenuItem.Text = "This Is A Master Server"
        Me.ThisIsASlaveServerToolStripMenuItem.Text = "This Is A Slave Server"
        Me.TabPage9.Text = "TabPage9"
        Me.TabPage11.Text = "TabPage11"
        Me.DigitalCertificateExistsToolStripMenuItem.Text = "Digital Certificate Exists"
        Me.TabPage12.Text = "TabPage12"
        Me.TabPage13.Text = "TabPage13"
        Me.TabPage14.Text = "TabPage14"
        Me.TabPage15.Text = "TabPage15"
        Me.TabPage16.Text = "TabPage16"
        Me.TabPage17.Text = "TabPage17"
        Me.TabPage18.Text = "TabPage18"
        Me.TabPage19.Text = "TabPage19"
        Me.HelpToolStripMenuItem.Text = "Help"
        Me.OpenASupportTicketToolStripMenuItem.Text = "Open A Support Ticket"
        Me.RemoteSupportToolStripMenuItem.Text = "Remote Support"
        Me.AdministratorGuideToolStripMenuItem.Text = "Administrator Guide"
        Me.CreateConfigurationBackupToolStripMenuItem.Text = "Create Configuration Backup"
        Me.TabPage20.Text = "TabPage20"
        Me.tabImageEnhancementBasic.Text = "ImageEnhancementBasic"
        Me.tabImageEnhancementScaleImages.Text = "ImageEnhancementScaleImages"
        Me.tabImageEnhancementRemoveColors.Text = "ImageEnhancementRemoveColors"
        Me.TabNewTM.Text = "TabNewTM"
        Me.TabOldTM.Text = "TabOldTM"
        Me.tabPdfSecurity.Text = "PdfSecurity"
        Me.TabPage21.Text = "TabPage21"
        Me.TabPage22.Text = "TabPage22"
        Me.RecreateWatchedFoldersFromDatabaseToolStripMenuItem.Text = "Recreate Watched Folders From Database"
        Me.QueuedToolStripMenuItem.Text = "Queued"
        Me.ShowQueuedFilesToolStripMenuItem.Text = "Show Queued Files"
        Me.DeleteAllQueuedFilesToolStripMenuItem.Text = "Delete All Queued Files"
        Me.TabPage23.Text = "TabPage23"
        Me.TabPage10.Text = "TabPage10"
        Me.TabPage24.Text = "TabPage24"
        Me.TabPage25.Text = "TabPage25"
        Me.TabPage26.Text = "TabPage26"
        Me.TabPage27.Text = "TabPage27"
        Me.TabPage28.Text = "TabPage28"
        Me.TabPage29.Text = "TabPage29"
        Me.RefreshAndCheckConfigurationToolStripMenuItem.Text = "Refresh And Check Configuration"
        Me.SendTestEmailToolStripMenuItem.Text = "Send Test Email"
        Me.TabPage30.Text = "TabPage30"
        Me.TabPage31.Text = "TabPage31"
        Me.TabPage32.Text = "TabPage32"
        Me.TabPage33.Text = "TabPage33"
        Me.tbpKI.Text = "KI"
        Me.tbpKiGenerelleEinstellungen.Text = "KiGenerelleEinstellungen"
        Me.tbpKiPrompt.Text = "KiPrompt"
        Me.tbpKiBatchSplit.Text = "KiBatchSplit"
        Me.tabEml.Text = "Eml"
        Me.tabAttachments.Text = "Attachments"
        Me.tbpKiDocumentSplitting.Text = "KiDocumentSplitting"
        Me.tvwFolder.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        Me.tvwFolder.Size = New System.Drawing.Size(250, 380)
        Me.tabFolderconfig.Location = New System.Drawing.Point(8, 72)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.tvwFolder)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.txbRootfolder)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.btnRootFolder)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.chbWatchSubfolder)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.lblSubfolderTreeviewDescription)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.lblDemotage)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.pnlSlave)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.lblServiceStatus)
        Me.SplitContainerMain.Panel1.Controls.Add(Me.lblPagesProcessed)
        Me.SplitContainerMain.Panel2.Controls.Add(Me.pnlConfiguations)
        Me.pnlConfiguations.Controls.Add(Me.tabFolderconfig)
        Me.pnlConfiguations.Controls.Add(Me.Label4)
        Me.pnlConfiguations.Controls.Add(Me.btnSpeichernSubFolder)
        Me.pnlConfiguations.Controls.Add(Me.txbLastFoundConfigFile)
        Me.pnlConfiguations.Controls.Add(Me.imgDeleteConfig)
        Me.pnlConfiguations.Controls.Add(Me.imgConfig)
        Me.pnlConfiguations.Controls.Add(Me.imgNoConfig)
        Me.pnlConfiguations.Controls.Add(Me.lblNoConfig)
        Me.pnlConfiguations.Controls.Add(Me.lblConfig)
        Me.pnlConfiguations.Controls.Add(Me.lblProzess)
        Me.tabFolderconfig.TabPages.Add(Me.tbpEingabe)
        Me.tabFolderconfig.TabPages.Add(Me.tbpProzess)
        Me.tabFolderconfig.TabPages.Add(Me.tbpAusgabe)
        Me.tabFolderconfig.TabPages.Add(Me.tbpKI)
        Me.tbpProzess.Controls.Add(Me.PictureBox4)
        Me.tbpProzess.Controls.Add(Me.PictureBox3)
        Me.tbpProzess.Controls.Add(Me.PictureBox2)
        Me.tbpProzess.Controls.Add(Me.PictureBox1)
        Me.tbpProzess.Controls.Add(Me.pnlPDFSettings)
        Me.tbpProzess.Controls.Add(Me.pnlOCR)
        Me.tbpProzess.Controls.Add(Me.pnlBarcode)
        Me.tbpProzess.Controls.Add(Me.pnlStamps)
        Me.tbpProzess.Controls.Add(Me.PictureBox8)
        Me.tbpProzess.Controls.Add(Me.pnlOtherSettings)
        Me.tbpProzess.Controls.Add(Me.balken4)
        Me.tbpProzess.Controls.Add(Me.balken3)
        Me.tbpProzess.Controls.Add(Me.balken8)
        Me.tbpProzess.Controls.Add(Me.balken2)
        Me.tbpProzess.Controls.Add(Me.balken1)
        Me.tbpProzess.Controls.Add(Me.PictureBox15)
        Me.tbpProzess.Controls.Add(Me.pnlPictureEnhancement)
        Me.tbpProzess.Controls.Add(Me.Balken20)
        Me.tbpProzess.Controls.Add(Me.PictureBox20)
        Me.tbpProzess.Controls.Add(Me.pnlDataExchanger)
        Me.tbpProzess.Controls.Add(Me.Balken21)
        Me.tbpProzess.Controls.Add(Me.PictureBox21)
        Me.pnlPDFSettings.Controls.Add(Me.Label30)
        Me.pnlPDFSettings.Controls.Add(Me.TabControl3)
        Me.pnlOCR.Controls.Add(Me.Label6)
        Me.pnlOCR.Controls.Add(Me.Label37)
        Me.pnlOCR.Controls.Add(Me.TabControl2)
        Me.pnlBarcode.Controls.Add(Me.chbDeleteBarcodepage)
        Me.pnlBarcode.Controls.Add(Me.lblBarcodesplit2)
        Me.pnlBarcode.Controls.Add(Me.ddlBarcodetypTrennen)
        Me.pnlBarcode.Controls.Add(Me.lblBarcodesplit1)
        Me.pnlBarcode.Controls.Add(Me.txbBarcodeSplitValue)
        Me.pnlBarcode.Controls.Add(Me.chbBarcodeSplit)
        Me.pnlBarcode.Controls.Add(Me.Label33)
        Me.pnlStamps.Controls.Add(Me.Label32)
        Me.pnlStamps.Controls.Add(Me.Label44)
        Me.pnlStamps.Controls.Add(Me.Label43)
        Me.pnlStamps.Controls.Add(Me.TabControl1)
        Me.tbpEingabe.Controls.Add(Me.PictureBox5)
        Me.tbpEingabe.Controls.Add(Me.balken5)
        Me.tbpEingabe.Controls.Add(Me.balken16)
        Me.tbpEingabe.Controls.Add(Me.PictureBox16)
        Me.tbpEingabe.Controls.Add(Me.pnlInputFolder)
        Me.tbpEingabe.Controls.Add(Me.pnlInputMail)
        Me.tbpEingabe.Controls.Add(Me.pnlIpaInpunt)
        Me.tbpEingabe.Controls.Add(Me.balken23)
        Me.tbpEingabe.Controls.Add(Me.PictureBox23)
        Me.tbpEingabe.Controls.Add(Me.balken24)
        Me.tbpEingabe.Controls.Add(Me.PictureBox24)
        Me.tbpEingabe.Controls.Add(Me.pnlXerox)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox6)
        Me.tbpAusgabe.Controls.Add(Me.pnlAusgabeFilesystem)
        Me.tbpAusgabe.Controls.Add(Me.pnlScan2Home)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox9)
        Me.tbpAusgabe.Controls.Add(Me.balken6)
        Me.tbpAusgabe.Controls.Add(Me.balken9)
        Me.tbpAusgabe.Controls.Add(Me.balken10)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox10)
        Me.tbpAusgabe.Controls.Add(Me.pnlSAP)
        Me.tbpAusgabe.Controls.Add(Me.pnlMetadaten)
        Me.tbpAusgabe.Controls.Add(Me.balken11)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox11)
        Me.tbpAusgabe.Controls.Add(Me.pnlEmail)
        Me.tbpAusgabe.Controls.Add(Me.Balken13)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox13)
        Me.tbpAusgabe.Controls.Add(Me.pnlPrint)
        Me.tbpAusgabe.Controls.Add(Me.balken12)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox14)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox17)
        Me.tbpAusgabe.Controls.Add(Me.balken18)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox12)
        Me.tbpAusgabe.Controls.Add(Me.pnlFax)
        Me.tbpAusgabe.Controls.Add(Me.pnlESM)
        Me.tbpAusgabe.Controls.Add(Me.balken19)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox19)
        Me.tbpAusgabe.Controls.Add(Me.pnlCloud)
        Me.tbpAusgabe.Controls.Add(Me.balken22)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox22)
        Me.tbpAusgabe.Controls.Add(Me.pnlElneLin)
        Me.tbpAusgabe.Controls.Add(Me.balken25)
        Me.tbpAusgabe.Controls.Add(Me.PictureBox25)
        Me.pnlOtherSettings.Controls.Add(Me.lblFixedPageSplittingValue)
        Me.pnlOtherSettings.Controls.Add(Me.txbFixedPageSplittingValue)
        Me.pnlOtherSettings.Controls.Add(Me.Label47)
        Me.pnlOtherSettings.Controls.Add(Me.chbFixedPageSplitting)
        Me.pnlOtherSettings.Controls.Add(Me.Label48)
        Me.pnlOtherSettings.Controls.Add(Me.lblFixedPageSplitActive)
        Me.pnlOtherSettings.Controls.Add(Me.lblBarcodeSplitActive)
        Me.pnlOtherSettings.Controls.Add(Me.Label41)
        Me.pnlOtherSettings.Controls.Add(Me.Label40)
        Me.pnlOtherSettings.Controls.Add(Me.txbBlankPageConfidence)
        Me.pnlOtherSettings.Controls.Add(Me.chbDeleteBlankPages)
        Me.pnlOtherSettings.Controls.Add(Me.TabControl7)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.Label45)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.ddlOutputFormat)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.ddlFileNameVariables)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.txbFinalFileName)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.txbFinalStorePath)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.ddlStorePathVariables)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.Label38)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.Label36)
        Me.pnlAusgabeFilesystem.Controls.Add(Me.Label35)
        Me.pnlScan2Home.Controls.Add(Me.Label51)
        Me.pnlScan2Home.Controls.Add(Me.lblLDAPExample)
        Me.pnlScan2Home.Controls.Add(Me.lblLDAPRoot)
        Me.pnlScan2Home.Controls.Add(Me.txbLDAProot)
        Me.pnlScan2Home.Controls.Add(Me.chbLDAPActiv)
        Me.pnlScan2Home.Controls.Add(Me.Label52)
        Me.pnlScan2Home.Controls.Add(Me.lblLDAPSearchvalueExample)
        Me.pnlScan2Home.Controls.Add(Me.lblLDAPSearchvalue)
        Me.pnlScan2Home.Controls.Add(Me.txbLDAPSearchvalue)
        Me.pnlScan2Home.Controls.Add(Me.chbErweiterteLDAPEinstellungen)
        Me.pnlScan2Home.Controls.Add(Me.lblAddBarcode6)
        Me.pnlScan2Home.Controls.Add(Me.txbAddBarcodeTopLeft)
        Me.pnlScan2Home.Controls.Add(Me.txbAddBarcodeTop)
        Me.pnlScan2Home.Controls.Add(Me.ddlAddBarcodeVariables)
        Me.pnlScan2Home.Controls.Add(Me.txbAddBarcodeValue)
        Me.pnlScan2Home.Controls.Add(Me.txbAddBarcodeFaktor)
        Me.pnlScan2Home.Controls.Add(Me.lblAddBarcode1)
        Me.pnlScan2Home.Controls.Add(Me.ddlAddBarcodeBarcodeType)
        Me.pnlScan2Home.Controls.Add(Me.chbAddBarcode)
        Me.pnlScan2Home.Controls.Add(Me.lblBarcodeDateiname)
        Me.pnlScan2Home.Controls.Add(Me.ddlBC1Typ)
        Me.pnlScan2Home.Controls.Add(Me.chbBC1)
        Me.pnlScan2Home.Controls.Add(Me.lblBarcodesplit3)
        Me.pnlScan2Home.Controls.Add(Me.ddlBarcodereadSensitivity)
        Me.pnlSAP.Controls.Add(Me.chbSAPExport)
        Me.pnlMetadaten.Controls.Add(Me.chbMetafileStorePathLikeFile)
        Me.pnlMetadaten.Controls.Add(Me.txbMetafileStorePath)
        Me.pnlMetadaten.Controls.Add(Me.llbExampleTXT)
        Me.pnlMetadaten.Controls.Add(Me.llbExampleXML)
        Me.pnlMetadaten.Controls.Add(Me.txbMetafileNameExtension)
        Me.pnlMetadaten.Controls.Add(Me.llbMetadatei1)
        Me.pnlMetadaten.Controls.Add(Me.ddlMetaFileTextVariables)
        Me.pnlMetadaten.Controls.Add(Me.txbMetafileText)
        Me.pnlMetadaten.Controls.Add(Me.chbCreateMetafile)
        Me.pnlMetadaten.Controls.Add(Me.txbScanlogPfad)
        Me.pnlMetadaten.Controls.Add(Me.llbScanlog1)
        Me.pnlMetadaten.Controls.Add(Me.ddlScanlogVariables)
        Me.pnlMetadaten.Controls.Add(Me.chbScanlog)
        Me.pnlMetadaten.Controls.Add(Me.txbScanlogVariables)
        Me.pnlMetadaten.Controls.Add(Me.btnBackupSelectPath)
        Me.pnlMetadaten.Controls.Add(Me.txbBackup)
        Me.pnlMetadaten.Controls.Add(Me.lblBackup1)
        Me.pnlMetadaten.Controls.Add(Me.chbBackup)
        Me.pnlMetadaten.Controls.Add(Me.lblBackup2)
        Me.pnlMetadaten.Controls.Add(Me.btnScanlog)
        Me.pnlMetadaten.Controls.Add(Me.txbScanlogFilename)
        Me.pnlMetadaten.Controls.Add(Me.llbScanlog2)
        Me.pnlMetadaten.Controls.Add(Me.lblScanlog3)
        Me.pnlMetadaten.Controls.Add(Me.Label8)
        Me.pnlMetadaten.Controls.Add(Me.lblMainCounterDigitsExample)
        Me.pnlMetadaten.Controls.Add(Me.lblFolderCounterDigitsExample)
        Me.pnlMetadaten.Controls.Add(Me.Label54)
        Me.pnlMetadaten.Controls.Add(Me.Label53)
        Me.pnlMetadaten.Controls.Add(Me.Label50)
        Me.pnlMetadaten.Controls.Add(Me.Label49)
        Me.pnlMetadaten.Controls.Add(Me.txbTotalpageCounterDigits)
        Me.pnlMetadaten.Controls.Add(Me.Label39)
        Me.pnlMetadaten.Controls.Add(Me.txbMainCounterDigits)
        Me.pnlMetadaten.Controls.Add(Me.Label24)
        Me.pnlMetadaten.Controls.Add(Me.txbFolderCounterDigits)
        Me.pnlMetadaten.Controls.Add(Me.Label22)
        Me.pnlMetadaten.Controls.Add(Me.btnSetFolderCounterValue)
        Me.pnlMetadaten.Controls.Add(Me.ddlMetaFileStoreVariables)
        Me.pnlMetadaten.Controls.Add(Me.txbBC7Value)
        Me.pnlMetadaten.Controls.Add(Me.ddlBC7Typ)
        Me.pnlMetadaten.Controls.Add(Me.chbBC7)
        Me.pnlMetadaten.Controls.Add(Me.txbBC6Value)
        Me.pnlMetadaten.Controls.Add(Me.ddlBC6Typ)
        Me.pnlMetadaten.Controls.Add(Me.chbBC6)
        Me.pnlMetadaten.Controls.Add(Me.txbBC5Value)
        Me.pnlMetadaten.Controls.Add(Me.ddlBC5Typ)
        Me.pnlMetadaten.Controls.Add(Me.chbBC5)
        Me.pnlMetadaten.Controls.Add(Me.txbBC4Value)
        Me.pnlMetadaten.Controls.Add(Me.ddlBC4Typ)
        Me.pnlMetadaten.Controls.Add(Me.chbBC4)
        Me.pnlMetadaten.Controls.Add(Me.txbBC3Value)
        Me.pnlMetadaten.Controls.Add(Me.ddlBC3Typ)
        Me.pnlMetadaten.Controls.Add(Me.chbBC3)
        Me.pnlMetadaten.Controls.Add(Me.txbBC2Value)
        Me.pnlMetadaten.Controls.Add(Me.ddlBC2Typ)
        Me.pnlMetadaten.Controls.Add(Me.chbBC2)
        Me.pnlMetadaten.Controls.Add(Me.Label67)
        Me.pnlMetadaten.Controls.Add(Me.txbBC1Value)
        Me.pnlMetadaten.Controls.Add(Me.Label66)
        Me.pnlMetadaten.Controls.Add(Me.Label80)
        Me.pnlMetadaten.Controls.Add(Me.Label79)
        Me.pnlMetadaten.Controls.Add(Me.Label78)
        Me.pnlMetadaten.Controls.Add(Me.Label77)
        Me.pnlMetadaten.Controls.Add(Me.Label76)
        Me.pnlMetadaten.Controls.Add(Me.Label75)
        Me.pnlMetadaten.Controls.Add(Me.Label74)
        Me.pnlMetadaten.Controls.Add(Me.Label73)
        Me.pnlMetadaten.Controls.Add(Me.Label72)
        Me.pnlMetadaten.Controls.Add(Me.Label71)
        Me.pnlMetadaten.Controls.Add(Me.Label70)
        Me.pnlMetadaten.Controls.Add(Me.Label69)
        Me.pnlMetadaten.Controls.Add(Me.Label68)
        Me.pnlMetadaten.Controls.Add(Me.Label85)
        Me.pnlMetadaten.Controls.Add(Me.pnlIpaMetadata)
        Me.pnlEmail.Controls.Add(Me.Label81)
        Me.pnlEmail.Controls.Add(Me.txbEmailCC)
        Me.pnlEmail.Controls.Add(Me.Label82)
        Me.pnlEmail.Controls.Add(Me.txbEmailAn)
        Me.pnlEmail.Controls.Add(Me.Label83)
        Me.pnlEmail.Controls.Add(Me.ddlVariablesEmailBetreff)
        Me.pnlEmail.Controls.Add(Me.chbEmail)
        Me.pnlEmail.Controls.Add(Me.txbEmailVon)
        Me.pnlEmail.Controls.Add(Me.chbEmailAttachment)
        Me.pnlEmail.Controls.Add(Me.llbEmailExample)
        Me.pnlEmail.Controls.Add(Me.ddlVariablesEmailBody)
        Me.pnlEmail.Controls.Add(Me.txbEmailBody)
        Me.pnlEmail.Controls.Add(Me.txbEmailBetreff)
        Me.pnlEmail.Controls.Add(Me.Label89)
        Me.pnlEmail.Controls.Add(Me.txbEmailBCC)
        Me.pnlEmail.Controls.Add(Me.Label88)
        Me.pnlEmail.Controls.Add(Me.Label87)
        Me.pnlEmail.Controls.Add(Me.Label86)
        Me.pnlEmail.Controls.Add(Me.ddlVariablesEmailVon)
        Me.pnlEmail.Controls.Add(Me.ddlVariablesEmailAn)
        Me.pnlEmail.Controls.Add(Me.ddlVariablesEmailCC)
        Me.pnlEmail.Controls.Add(Me.ddlVariablesEmailBCC)
        Me.pnlPrint.Controls.Add(Me.chbPrintDuplex)
        Me.pnlPrint.Controls.Add(Me.chbPrintColor)
        Me.pnlPrint.Controls.Add(Me.ddlPrinter)
        Me.pnlPrint.Controls.Add(Me.Label90)
        Me.pnlPrint.Controls.Add(Me.Label91)
        Me.pnlPrint.Controls.Add(Me.Label92)
        Me.pnlPrint.Controls.Add(Me.Label93)
        Me.pnlPrint.Controls.Add(Me.Label94)
        Me.pnlPrint.Controls.Add(Me.chbPrint)
        Me.pnlPrint.Controls.Add(Me.txbPrintCopies)
        Me.pnlPrint.Controls.Add(Me.Label84)
        Me.pnlPrint.Controls.Add(Me.ddlPrintDuplexAusrichtung)
        Me.pnlPrint.Controls.Add(Me.chbPrintAllPages)
        Me.pnlPrint.Controls.Add(Me.Label97)
        Me.pnlPrint.Controls.Add(Me.Label96)
        Me.pnlPrint.Controls.Add(Me.txbPrintToPage)
        Me.pnlPrint.Controls.Add(Me.Label95)
        Me.pnlPrint.Controls.Add(Me.txbPrintFromPage)
        Me.pnlPrint.Controls.Add(Me.Label118)
        Me.pnlPrint.Controls.Add(Me.Label117)
        Me.pnlPrint.Controls.Add(Me.Label116)
        Me.pnlPrint.Controls.Add(Me.Label115)
        Me.pnlPrint.Controls.Add(Me.Label113)
        Me.pnlPrint.Controls.Add(Me.Label112)
        Me.pnlPrint.Controls.Add(Me.Label103)
        Me.pnlPrint.Controls.Add(Me.Label100)
        Me.pnlPrint.Controls.Add(Me.Label46)
        Me.pnlPrint.Controls.Add(Me.Label42)
        Me.pnlPrint.Controls.Add(Me.Label102)
        Me.pnlPrint.Controls.Add(Me.chbBC7Hold)
        Me.pnlPrint.Controls.Add(Me.chbBC6Hold)
        Me.pnlPrint.Controls.Add(Me.chbBC5Hold)
        Me.pnlPrint.Controls.Add(Me.chbBC4Hold)
        Me.pnlPrint.Controls.Add(Me.chbBC3Hold)
        Me.pnlPrint.Controls.Add(Me.chbBC2Hold)
        Me.pnlPrint.Controls.Add(Me.Label124)
        Me.pnlPrint.Controls.Add(Me.chbBC1Hold)
        Me.pnlPrint.Controls.Add(Me.ddlPrintCopies)
        Me.pnlPrint.Controls.Add(Me.chbPrintAutorotate)
        Me.pnlPrint.Controls.Add(Me.Label126)
        Me.pnlPrint.Controls.Add(Me.ddlPrinter5)
        Me.pnlPrint.Controls.Add(Me.ddlPrinter4)
        Me.pnlPrint.Controls.Add(Me.ddlPrinter3)
        Me.pnlPrint.Controls.Add(Me.ddlPrinter2)
        Me.pnlPrint.Controls.Add(Me.chbMorePrinters)
        Me.pnlPrint.Controls.Add(Me.rdbFileExistInsertBeforeFirst)
        Me.pnlPrint.Controls.Add(Me.rdbFileExistInsertAfterLast)
        Me.pnlPrint.Controls.Add(Me.rdbFileExistCreateNewFile)
        Me.pnlPrint.Controls.Add(Me.rdbFileExistOverwrite)
        Me.pnlPrint.Controls.Add(Me.Label127)
        Me.pnlPrint.Controls.Add(Me.chbPageCountFinalPDF)
        Me.pnlPrint.Controls.Add(Me.lblAddBarcode5)
        Me.pnlPrint.Controls.Add(Me.lblAddBarcode4)
        Me.pnlPrint.Controls.Add(Me.lblAddBarcode3)
        Me.pnlPrint.Controls.Add(Me.lblAddBarcode2)
        Me.pnlPrint.Controls.Add(Me.btnSetChosenFolderStorePath)
        Me.pnlPrint.Controls.Add(Me.lblAttentionOutputFormat)
        Me.pnlPrint.Controls.Add(Me.btnStoreFileSecondLocation)
        Me.pnlPrint.Controls.Add(Me.txbStoreFileSecondLocation)
        Me.pnlPrint.Controls.Add(Me.Label128)
        Me.pnlPrint.Controls.Add(Me.btnDeleteStoreSecondFile)
        Me.pnlInputFolder.Controls.Add(Me.Label119)
        Me.pnlInputFolder.Controls.Add(Me.TabControl4)
        Me.pnlInputMail.Controls.Add(Me.balken17)
        Me.pnlInputMail.Controls.Add(Me.chbOcrActive)
        Me.pnlInputMail.Controls.Add(Me.chbDeleteProcessedFileAfterPrint)
        Me.pnlInputMail.Controls.Add(Me.chbDeleteProcessedFileAfterMail)
        Me.pnlInputMail.Controls.Add(Me.chbDeleteEmptyPageIf1Page)
        Me.pnlInputMail.Controls.Add(Me.TabControl8)
        Me.pnlInputMail.Controls.Add(Me.pnlEmailExtFilter)
        Me.TabControl1.TabPages.Add(Me.TabPage1)
        Me.TabControl1.TabPages.Add(Me.TabPage2)
        Me.TabControl1.TabPages.Add(Me.TabPage3)
        Me.TabControl1.TabPages.Add(Me.TabPage4)
        Me.TabPage1.Controls.Add(Me.ddlStampVariables)
        Me.TabPage1.Controls.Add(Me.Label21)
        Me.TabPage1.Controls.Add(Me.Label20)
        Me.TabPage1.Controls.Add(Me.Label19)
        Me.TabPage1.Controls.Add(Me.Label18)
        Me.TabPage1.Controls.Add(Me.Label17)
        Me.TabPage1.Controls.Add(Me.Label16)
        Me.TabPage1.Controls.Add(Me.Label15)
        Me.TabPage1.Controls.Add(Me.Label14)
        Me.TabPage1.Controls.Add(Me.Label13)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.txbTextfieldHigh)
        Me.TabPage1.Controls.Add(Me.txbTextfieldWidth)
        Me.TabPage1.Controls.Add(Me.txbTextfieldDistanceLeft)
        Me.TabPage1.Controls.Add(Me.txbTextfieldDistanceBottom)
        Me.TabPage1.Controls.Add(Me.txbTextfieldBackgroundColor)
        Me.TabPage1.Controls.Add(Me.txbTextfieldBorderColor)
        Me.TabPage1.Controls.Add(Me.txbTextfieldFontColor)
        Me.TabPage1.Controls.Add(Me.txbTextfieldFontsize)
        Me.TabPage1.Controls.Add(Me.txbTextfieldText)
        Me.TabPage1.Controls.Add(Me.txbTextfieldName)
        Me.TabPage1.Controls.Add(Me.chbAddTextfield)
        Me.TabPage2.Controls.Add(Me.chbFillIdentstempel)
        Me.TabPage2.Controls.Add(Me.Label23)
        Me.TabPage2.Controls.Add(Me.Label25)
        Me.TabPage2.Controls.Add(Me.Label26)
        Me.TabPage2.Controls.Add(Me.Label27)
        Me.TabPage2.Controls.Add(Me.Label28)
        Me.TabPage2.Controls.Add(Me.Label31)
        Me.TabPage2.Controls.Add(Me.txbIdentstempelRadius)
        Me.TabPage2.Controls.Add(Me.txbIdentstempelDistanceLeft)
        Me.TabPage2.Controls.Add(Me.txbIdentstempelDistnaceBottom)
        Me.TabPage2.Controls.Add(Me.txbIdentstempelLineColor)
        Me.TabPage2.Controls.Add(Me.chbAddIdenstempel)
        Me.TabPage3.Controls.Add(Me.chbPageNumberingMax)
        Me.TabPage3.Controls.Add(Me.Label144)
        Me.TabPage3.Controls.Add(Me.txbPageNumberingPost)
        Me.TabPage3.Controls.Add(Me.Label139)
        Me.TabPage3.Controls.Add(Me.txbPageNumberingPre)
        Me.TabPage3.Controls.Add(Me.Label140)
        Me.TabPage3.Controls.Add(Me.Label141)
        Me.TabPage3.Controls.Add(Me.Label142)
        Me.TabPage3.Controls.Add(Me.Label143)
        Me.TabPage3.Controls.Add(Me.txbPageNumberingDistanceLeft)
        Me.TabPage3.Controls.Add(Me.txbPageNumberingDistanceBottom)
        Me.TabPage3.Controls.Add(Me.txbPageNumberingSize)
        Me.TabPage3.Controls.Add(Me.chbPageNumbering)
        Me.TabPage4.Controls.Add(Me.Label150)
        Me.TabPage4.Controls.Add(Me.Label149)
        Me.TabPage4.Controls.Add(Me.txbImageStampFaktor)
        Me.TabPage4.Controls.Add(Me.Button1)
        Me.TabPage4.Controls.Add(Me.Label145)
        Me.TabPage4.Controls.Add(Me.Label146)
        Me.TabPage4.Controls.Add(Me.Label147)
        Me.TabPage4.Controls.Add(Me.Label148)
        Me.TabPage4.Controls.Add(Me.txbImageStampDistanceLeft)
        Me.TabPage4.Controls.Add(Me.txbImageStampDistanceBottom)
        Me.TabPage4.Controls.Add(Me.txbImageStampFile)
        Me.TabPage4.Controls.Add(Me.chbImageStamp)
        Me.TabPage4.Controls.Add(Me.chbAddImageStampEveryPage)
        Me.TabPage4.Controls.Add(Me.lblEnt1)
        Me.TabPage4.Controls.Add(Me.Label155)
        Me.TabPage4.Controls.Add(Me.Label154)
        Me.TabPage4.Controls.Add(Me.txbMultiThreadsStartPages)
        Me.TabPage4.Controls.Add(Me.Label153)
        Me.TabPage4.Controls.Add(Me.Label152)
        Me.TabPage4.Controls.Add(Me.Label151)
        Me.TabPage4.Controls.Add(Me.ddlMaxThreads)
        Me.TabPage4.Controls.Add(Me.chbBCOrdering)
        Me.TabControl2.TabPages.Add(Me.TabPage5)
        Me.TabControl2.TabPages.Add(Me.TabPage6)
        Me.TabControl2.TabPages.Add(Me.TabPage7)
        Me.TabControl2.TabPages.Add(Me.TabPage8)
        Me.TabPage8.Controls.Add(Me.Label159)
        Me.TabPage8.Controls.Add(Me.txbOCRZone7RegExGroup)
        Me.TabPage8.Controls.Add(Me.txbOCRZone7RegEx)
        Me.TabPage8.Controls.Add(Me.ddlOCRZone7Language)
        Me.TabPage8.Controls.Add(Me.txbOCRZone7Coordinates)
        Me.TabPage8.Controls.Add(Me.btnOCRZone7)
        Me.TabPage8.Controls.Add(Me.chbOCRZone7)
        Me.TabPage8.Controls.Add(Me.txbOCRZone6RegExGroup)
        Me.TabPage8.Controls.Add(Me.txbOCRZone6RegEx)
        Me.TabPage8.Controls.Add(Me.ddlOCRZone6Language)
        Me.TabPage8.Controls.Add(Me.txbOCRZone6Coordinates)
        Me.TabPage8.Controls.Add(Me.btnOCRZone6)
        Me.TabPage8.Controls.Add(Me.chbOCRZone6)
        Me.TabPage8.Controls.Add(Me.txbOCRZone5RegExGroup)
        Me.TabPage8.Controls.Add(Me.txbOCRZone5RegEx)
        Me.TabPage8.Controls.Add(Me.ddlOCRZone5Language)
        Me.TabPage8.Controls.Add(Me.txbOCRZone5Coordinates)
        Me.TabPage8.Controls.Add(Me.btnOCRZone5)
        Me.TabPage8.Controls.Add(Me.chbOCRZone5)
        Me.TabPage8.Controls.Add(Me.txbOCRZone4RegExGroup)
        Me.TabPage8.Controls.Add(Me.txbOCRZone4RegEx)
        Me.TabPage8.Controls.Add(Me.ddlOCRZone4Language)
        Me.TabPage8.Controls.Add(Me.txbOCRZone4Coordinates)
        Me.TabPage8.Controls.Add(Me.btnOCRZone4)
        Me.TabPage8.Controls.Add(Me.chbOCRZone4)
        Me.TabPage8.Controls.Add(Me.txbOCRZone3RegExGroup)
        Me.TabPage8.Controls.Add(Me.txbOCRZone3RegEx)
        Me.TabPage8.Controls.Add(Me.ddlOCRZone3Language)
        Me.TabPage8.Controls.Add(Me.txbOCRZone3Coordinates)
        Me.TabPage8.Controls.Add(Me.btnOCRZone3)
        Me.TabPage8.Controls.Add(Me.chbOCRZone3)
        Me.TabPage8.Controls.Add(Me.txbOCRZone2RegExGroup)
        Me.TabPage8.Controls.Add(Me.txbOCRZone2RegEx)
        Me.TabPage8.Controls.Add(Me.ddlOCRZone2Language)
        Me.TabPage8.Controls.Add(Me.txbOCRZone2Coordinates)
        Me.TabPage8.Controls.Add(Me.btnOCRZone2)
        Me.TabPage8.Controls.Add(Me.chbOCRZone2)
        Me.TabPage8.Controls.Add(Me.Label163)
        Me.TabPage8.Controls.Add(Me.Label162)
        Me.TabPage8.Controls.Add(Me.Label161)
        Me.TabPage8.Controls.Add(Me.txbOCRZone1RegExGroup)
        Me.TabPage8.Controls.Add(Me.txbOCRZone1RegEx)
        Me.TabPage8.Controls.Add(Me.ddlOCRZone1Language)
        Me.TabPage8.Controls.Add(Me.txbOCRZone1Coordinates)
        Me.TabPage8.Controls.Add(Me.btnOCRZone1)
        Me.TabPage8.Controls.Add(Me.Label160)
        Me.TabPage8.Controls.Add(Me.chbOCRZone1)
        Me.TabPage8.Controls.Add(Me.btnOCRZoneShowZones)
        Me.TabPage8.Controls.Add(Me.llbRegexDocu)
        Me.TabPage8.Controls.Add(Me.Label122)
        Me.TabPage8.Controls.Add(Me.llbRegexTester)
        Me.TabPage8.Controls.Add(Me.txbRegexPattern7)
        Me.TabPage8.Controls.Add(Me.txbRegexPattern6)
        Me.TabPage8.Controls.Add(Me.txbRegexPattern5)
        Me.TabPage8.Controls.Add(Me.txbRegexPattern4)
        Me.TabPage8.Controls.Add(Me.txbRegexPattern3)
        Me.TabPage8.Controls.Add(Me.txbRegexPattern2)
        Me.TabPage8.Controls.Add(Me.txbRegexPattern1)
        Me.TabPage8.Controls.Add(Me.lbl7)
        Me.TabPage8.Controls.Add(Me.lbl6)
        Me.TabPage8.Controls.Add(Me.lbl5)
        Me.TabPage8.Controls.Add(Me.lbl4)
        Me.TabPage8.Controls.Add(Me.lbl3)
        Me.TabPage8.Controls.Add(Me.lbl2)
        Me.TabPage8.Controls.Add(Me.Label104)
        Me.TabPage8.Controls.Add(Me.Label105)
        Me.TabPage8.Controls.Add(Me.Label106)
        Me.TabPage8.Controls.Add(Me.Label107)
        Me.TabPage8.Controls.Add(Me.Label108)
        Me.TabPage8.Controls.Add(Me.Label109)
        Me.TabPage8.Controls.Add(Me.Label110)
        Me.TabPage8.Controls.Add(Me.txbRegexGroup7)
        Me.TabPage8.Controls.Add(Me.chbRegex7)
        Me.TabPage8.Controls.Add(Me.txbRegexGroup6)
        Me.TabPage8.Controls.Add(Me.chbRegex6)
        Me.TabPage8.Controls.Add(Me.txbRegexGroup5)
        Me.TabPage8.Controls.Add(Me.chbRegex5)
        Me.TabPage8.Controls.Add(Me.txbRegexGroup4)
        Me.TabPage8.Controls.Add(Me.chbRegex4)
        Me.TabPage8.Controls.Add(Me.txbRegexGroup3)
        Me.TabPage8.Controls.Add(Me.chbRegex3)
        Me.TabPage8.Controls.Add(Me.txbRegexGroup2)
        Me.TabPage8.Controls.Add(Me.chbRegex2)
        Me.TabPage8.Controls.Add(Me.Label111)
        Me.TabPage8.Controls.Add(Me.txbRegexGroup1)
        Me.TabPage8.Controls.Add(Me.lbl1)
        Me.TabPage8.Controls.Add(Me.Label114)
        Me.TabPage8.Controls.Add(Me.chbRegex1)
        Me.pnlFax.Controls.Add(Me.chBFaxEmailAfterFax)
        Me.pnlFax.Controls.Add(Me.Label171)
        Me.pnlFax.Controls.Add(Me.chbFaxLPRinstalled)
        Me.pnlFax.Controls.Add(Me.ddlFaxNumber)
        Me.pnlFax.Controls.Add(Me.ddlFaxEmailTo)
        Me.pnlFax.Controls.Add(Me.Label166)
        Me.pnlFax.Controls.Add(Me.Label167)
        Me.pnlFax.Controls.Add(Me.Label168)
        Me.pnlFax.Controls.Add(Me.Label170)
        Me.pnlFax.Controls.Add(Me.chbFaxSendFax)
        Me.pnlFax.Controls.Add(Me.txbFaxIP)
        Me.pnlFax.Controls.Add(Me.Label98)
        Me.pnlFax.Controls.Add(Me.lblEnt3)
        Me.pnlFax.Controls.Add(Me.chbAddTextfieldEveryPage)
        Me.pnlFax.Controls.Add(Me.txbOCRZone7CharWhitelist)
        Me.pnlFax.Controls.Add(Me.txbOCRZone6CharWhitelist)
        Me.pnlFax.Controls.Add(Me.txbOCRZone5CharWhitelist)
        Me.pnlFax.Controls.Add(Me.txbOCRZone4CharWhitelist)
        Me.pnlFax.Controls.Add(Me.txbOCRZone3CharWhitelist)
        Me.pnlFax.Controls.Add(Me.txbOCRZone2CharWhitelist)
        Me.pnlFax.Controls.Add(Me.txbOCRZone1CharWhitelist)
        Me.pnlFax.Controls.Add(Me.btnAddUmlauts)
        Me.pnlFax.Controls.Add(Me.btnAddDigits)
        Me.pnlFax.Controls.Add(Me.btnSmallLetters)
        Me.pnlFax.Controls.Add(Me.btnCapitalLetters)
        Me.pnlFax.Controls.Add(Me.txbCharWhitelist)
        Me.pnlFax.Controls.Add(Me.Label125)
        Me.pnlESM.Controls.Add(Me.ddlESMSciptFile)
        Me.pnlESM.Controls.Add(Me.txbESMScript)
        Me.pnlESM.Controls.Add(Me.rbtESMEnd)
        Me.pnlESM.Controls.Add(Me.rbtESMBeforeStore)
        Me.pnlESM.Controls.Add(Me.rbtESMStart)
        Me.pnlESM.Controls.Add(Me.chbEnableESM)
        Me.pnlESM.Controls.Add(Me.ddlESMVariables)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicBitonalRemoveIsolatedDots2x2)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicDespeckleMore)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicDespeckle)
        Me.pnlPictureEnhancement.Controls.Add(Me.Label156)
        Me.pnlPictureEnhancement.Controls.Add(Me.Label173)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicDelate8Directions)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicDelate4Directions)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPictureEnhancement)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicRemoveHolePunch)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicAutoDeskew)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicFxBitonalErode8)
        Me.pnlPictureEnhancement.Controls.Add(Me.Label99)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicRemoveLinesVertical)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicRemoveLinesHorizontal)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicRemoveBlueComponent)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicRemoveGreenComponent)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicRemoveRedComponent)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbConvertToBW)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbPicBitonalTreshhold)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbPicConvertTo8BppGrayScaleAdv)
        Me.pnlPictureEnhancement.Controls.Add(Me.Label165)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblEnt4)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblExtractTextAsMetafilePageSeperator)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbExtractTextAsMetafilePageSeperator)
        Me.pnlPictureEnhancement.Controls.Add(Me.chbExtractTextAsMetafile)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPserver5)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAPserver5)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPserver4)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAPserver4)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPserver3)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAPserver3)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPserver2)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAPserver2)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPserver)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAPserver)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPRoot5)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAProot5)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPRoot4)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAProot4)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPRoot3)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAProot3)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPRoot2)
        Me.pnlPictureEnhancement.Controls.Add(Me.txbLDAProot2)
        Me.pnlPictureEnhancement.Controls.Add(Me.lblLDAPping)
        Me.pnlPictureEnhancement.Controls.Add(Me.TabControl6)
        Me.pnlSlave.Controls.Add(Me.Label174)
        Me.pnlSlave.Controls.Add(Me.Label175)
        Me.pnlSlave.Controls.Add(Me.lblmaster)
        Me.TabControl3.TabPages.Add(Me.TabPage9)
        Me.TabControl3.TabPages.Add(Me.TabPage11)
        Me.TabPage9.Controls.Add(Me.chbFixedPageRotation)
        Me.TabPage9.Controls.Add(Me.grpPDFSettings)
        Me.grpPDFSettings.Controls.Add(Me.txbPDFStichwoerter)
        Me.grpPDFSettings.Controls.Add(Me.ddlPDFStichwoerterVariables)
        Me.grpPDFSettings.Controls.Add(Me.txbPDFThema)
        Me.grpPDFSettings.Controls.Add(Me.ddlPDFThemaVariables)
        Me.grpPDFSettings.Controls.Add(Me.txbPDFVerfasser)
        Me.grpPDFSettings.Controls.Add(Me.ddlPDFVerfasserVariables)
        Me.grpPDFSettings.Controls.Add(Me.txbPDFTitel)
        Me.grpPDFSettings.Controls.Add(Me.ddlPDFTitelVariables)
        Me.grpPDFSettings.Controls.Add(Me.Label58)
        Me.grpPDFSettings.Controls.Add(Me.Label57)
        Me.grpPDFSettings.Controls.Add(Me.Label56)
        Me.grpPDFSettings.Controls.Add(Me.Label55)
        Me.grpPDFSettings.Controls.Add(Me.ddlRotationDegrees)
        Me.grpPDFSettings.Controls.Add(Me.chbPdfRotation)
        Me.grpPDFSettings.Controls.Add(Me.Label7)
        Me.TabPage11.Controls.Add(Me.chbdsDigitalSign)
        Me.TabPage11.Controls.Add(Me.btnDigitalCertificate)
        Me.TabPage11.Controls.Add(Me.lblSignPDF)
        Me.TabPage11.Controls.Add(Me.txbChangeFileOwner)
        Me.TabPage11.Controls.Add(Me.ddlChangeFileOwner)
        Me.TabPage11.Controls.Add(Me.chbChangeFileOwner)
        Me.TabPage11.Controls.Add(Me.lblTotalpageCounterDigitsExample)
        Me.TabControl4.TabPages.Add(Me.TabPage12)
        Me.TabControl4.TabPages.Add(Me.TabPage13)
        Me.TabControl4.TabPages.Add(Me.TabPage14)
        Me.TabControl4.TabPages.Add(Me.TabPage15)
        Me.TabPage12.Controls.Add(Me.Label178)
        Me.TabPage12.Controls.Add(Me.txbFolderResponseDelay)
        Me.TabPage12.Controls.Add(Me.Label172)
        Me.TabPage12.Controls.Add(Me.chbUpfrontToPDF)
        Me.TabPage12.Controls.Add(Me.Label121)
        Me.TabPage12.Controls.Add(Me.Label120)
        Me.TabPage12.Controls.Add(Me.txbFilterPath)
        Me.TabPage12.Controls.Add(Me.Label64)
        Me.TabPage12.Controls.Add(Me.Label65)
        Me.TabPage12.Controls.Add(Me.txbFilterFilename)
        Me.TabPage12.Controls.Add(Me.Label62)
        Me.TabPage12.Controls.Add(Me.Label63)
        Me.TabPage12.Controls.Add(Me.Label61)
        Me.TabPage12.Controls.Add(Me.Label60)
        Me.TabPage12.Controls.Add(Me.txbFolderpriority)
        Me.TabPage12.Controls.Add(Me.Label59)
        Me.TabPage12.Controls.Add(Me.txbfileFilterOCR)
        Me.TabPage12.Controls.Add(Me.chbDeleteSource)
        Me.TabPage12.Controls.Add(Me.Label3)
        Me.TabPage12.Controls.Add(Me.Label2)
        Me.TabPage13.Controls.Add(Me.btnTestString)
        Me.TabPage13.Controls.Add(Me.txbReadStringRegEx)
        Me.TabPage13.Controls.Add(Me.lblReadString)
        Me.TabPage13.Controls.Add(Me.rbtReadString)
        Me.TabPage13.Controls.Add(Me.Label177)
        Me.TabPage13.Controls.Add(Me.btnPanelPlusTest)
        Me.TabPage13.Controls.Add(Me.btnXstTest)
        Me.TabPage13.Controls.Add(Me.btnXmlTest)
        Me.TabPage13.Controls.Add(Me.txbReadASCIIRegEx)
        Me.TabPage13.Controls.Add(Me.lblReadASCIIRegEx)
        Me.TabPage13.Controls.Add(Me.rbtReadNothing)
        Me.TabPage13.Controls.Add(Me.rbtReadOtherXml)
        Me.TabPage13.Controls.Add(Me.rbtReadKyoXml)
        Me.TabPage13.Controls.Add(Me.rbtReadXeroxXst)
        Me.TabPage13.Controls.Add(Me.lblXeroxMeta)
        Me.TabPage14.Controls.Add(Me.Label176)
        Me.TabPage14.Controls.Add(Me.chbPickLog)
        Me.TabPage14.Controls.Add(Me.Label5)
        Me.TabPage14.Controls.Add(Me.ddlLoglevel)
        Me.TabPage14.Controls.Add(Me.txbReadStringFileExtension)
        Me.TabPage14.Controls.Add(Me.lblReadStringFileExtension)
        Me.TabPage15.Controls.Add(Me.ddlAddBarcodeStampVar)
        Me.TabPage15.Controls.Add(Me.chbAddBarcodeStampEveryPage)
        Me.TabPage15.Controls.Add(Me.Label180)
        Me.TabPage15.Controls.Add(Me.txbAddBarcodeStampFaktor)
        Me.TabPage15.Controls.Add(Me.Label181)
        Me.TabPage15.Controls.Add(Me.Label182)
        Me.TabPage15.Controls.Add(Me.Label183)
        Me.TabPage15.Controls.Add(Me.Label184)
        Me.TabPage15.Controls.Add(Me.txbAddBarcodeStampDistLeft)
        Me.TabPage15.Controls.Add(Me.txbAddBarcodeStampDistTop)
        Me.TabPage15.Controls.Add(Me.txbAddBarcodeStampValue)
        Me.TabPage15.Controls.Add(Me.chbAddBarcodeStamp)
        Me.TabPage15.Controls.Add(Me.Label185)
        Me.TabPage15.Controls.Add(Me.txbEmailMaxAttachmentSize)
        Me.TabPage15.Controls.Add(Me.Label179)
        Me.TabPage15.Controls.Add(Me.chbEmailCheckAttachmentSize)
        Me.TabPage15.Controls.Add(Me.txbReplaceCharacterZone7)
        Me.TabPage15.Controls.Add(Me.chbDeleteBlanksZone7)
        Me.TabPage15.Controls.Add(Me.txbReplaceCharacterZone6)
        Me.TabPage15.Controls.Add(Me.chbDeleteBlanksZone6)
        Me.TabPage15.Controls.Add(Me.txbReplaceCharacterZone5)
        Me.TabPage15.Controls.Add(Me.chbDeleteBlanksZone5)
        Me.TabPage15.Controls.Add(Me.txbReplaceCharacterZone4)
        Me.TabPage15.Controls.Add(Me.chbDeleteBlanksZone4)
        Me.TabPage15.Controls.Add(Me.txbReplaceCharacterZone3)
        Me.TabPage15.Controls.Add(Me.chbDeleteBlanksZone3)
        Me.TabPage15.Controls.Add(Me.txbReplaceCharacterZone2)
        Me.TabPage15.Controls.Add(Me.chbDeleteBlanksZone2)
        Me.TabPage15.Controls.Add(Me.txbReplaceCharacterZone1)
        Me.TabPage15.Controls.Add(Me.chbDeleteBlanksZone1)
        Me.TabPage15.Controls.Add(Me.Label187)
        Me.TabPage15.Controls.Add(Me.Label186)
        Me.pnlDataExchanger.Controls.Add(Me.Label224)
        Me.pnlDataExchanger.Controls.Add(Me.lstDataExchanger)
        Me.pnlDataExchanger.Controls.Add(Me.pcbMetadataPlus)
        Me.pnlDataExchanger.Controls.Add(Me.ddlNewDataExchangerCommand)
        Me.pnlDataExchanger.Controls.Add(Me.ddlNewDataExchangerVariable)
        Me.pnlDataExchanger.Controls.Add(Me.txbNewDataExchangerValue2)
        Me.pnlDataExchanger.Controls.Add(Me.txbNewDataExchangerValue1)
        Me.pnlDataExchanger.Controls.Add(Me.lblNewDataExchangerValue2)
        Me.pnlDataExchanger.Controls.Add(Me.lblNewDataExchangerValue1)
        Me.pnlDataExchanger.Controls.Add(Me.pcbMetadataMinus)
        Me.pnlDataExchanger.Controls.Add(Me.PictureBox7)
        Me.pnlDataExchanger.Controls.Add(Me.chbMakePDFA)
        Me.pnlDataExchanger.Controls.Add(Me.ddlPDF_A_Standard)
        Me.pnlDataExchanger.Controls.Add(Me.Label188)
        Me.pnlDataExchanger.Controls.Add(Me.txbBlankSpaceDetectorValue)
        Me.pnlCloud.Controls.Add(Me.chbCloudGoogleDriveActive)
        Me.pnlCloud.Controls.Add(Me.TabControl5)
        Me.pnlCloud.Controls.Add(Me.TabControl9)
        Me.TabControl5.TabPages.Add(Me.TabPage16)
        Me.TabControl5.TabPages.Add(Me.TabPage17)
        Me.TabControl5.TabPages.Add(Me.TabPage18)
        Me.TabControl5.TabPages.Add(Me.TabPage19)
        Me.TabControl5.TabPages.Add(Me.TabPage20)
        Me.TabPage17.Controls.Add(Me.Label190)
        Me.TabPage17.Controls.Add(Me.btnGDriveAuthorize)
        Me.TabPage17.Controls.Add(Me.ddlCloudGdriveVariablesFilename)
        Me.TabPage17.Controls.Add(Me.ddlCloudGdriveVariablesFoldername)
        Me.TabPage17.Controls.Add(Me.txbCloudGDriveFilename)
        Me.TabPage17.Controls.Add(Me.txbCloudGDriveFolder)
        Me.TabPage17.Controls.Add(Me.Label191)
        Me.TabPage17.Controls.Add(Me.Label189)
        Me.TabPage17.Controls.Add(Me.chbCloudSharepointRenameIfExists)
        Me.TabPage17.Controls.Add(Me.chbCloudSharepointOverwriteIfExists)
        Me.TabPage17.Controls.Add(Me.txbCloudSharepointURI)
        Me.TabPage17.Controls.Add(Me.Label194)
        Me.TabPage17.Controls.Add(Me.Label195)
        Me.TabPage17.Controls.Add(Me.ddlCloudSharePointVariablesFilename)
        Me.TabPage17.Controls.Add(Me.ddlCloudSharePointVariablesFoldername)
        Me.TabPage17.Controls.Add(Me.txbCloudSharepointFilename)
        Me.TabPage17.Controls.Add(Me.txbCloudSharepointFoldername)
        Me.TabPage17.Controls.Add(Me.Label192)
        Me.TabPage17.Controls.Add(Me.Label193)
        Me.TabPage17.Controls.Add(Me.chbCloudSharepointActive)
        Me.TabPage17.Controls.Add(Me.txbCloudSharepointUserpassword)
        Me.TabPage17.Controls.Add(Me.txbCloudSharepointUseremail)
        Me.TabPage17.Controls.Add(Me.Label196)
        Me.TabPage17.Controls.Add(Me.Label197)
        Me.TabPage18.Controls.Add(Me.txbCloudDropboxAccessToken)
        Me.TabPage18.Controls.Add(Me.DropboxAccessTokenLabel)
        Me.TabPage18.Controls.Add(Me.ddlCloudDropboxVariablesFilename)
        Me.TabPage18.Controls.Add(Me.ddlCloudDropboxVariablesFoldername)
        Me.TabPage18.Controls.Add(Me.txbCloudDropboxFilename)
        Me.TabPage18.Controls.Add(Me.txbCloudDropboxFoldername)
        Me.TabPage18.Controls.Add(Me.Label198)
        Me.TabPage18.Controls.Add(Me.Label199)
        Me.TabPage18.Controls.Add(Me.chbCloudDropboxEnabled)
        Me.TabPage18.Controls.Add(Me.chbCloudDropboxRenameIfExist)
        Me.TabPage18.Controls.Add(Me.chbCloudDropboxOverwriteIfExists)
        Me.TabPage18.Controls.Add(Me.chbAttachMetadataFileToPDF)
        Me.TabPage18.Controls.Add(Me.ddlCloudGdriveFolderBrowser)
        Me.TabPage18.Controls.Add(Me.Label200)
        Me.TabPage19.Controls.Add(Me.ddlCloudFtpBasefolder)
        Me.TabPage19.Controls.Add(Me.Label205)
        Me.TabPage19.Controls.Add(Me.txbCloudFtpPassword)
        Me.TabPage19.Controls.Add(Me.Label204)
        Me.TabPage19.Controls.Add(Me.chbCloudFtpRenameIfExist)
        Me.TabPage19.Controls.Add(Me.chbCloudFtpOverwriteIfExists)
        Me.TabPage19.Controls.Add(Me.txbCloudFtpUsername)
        Me.TabPage19.Controls.Add(Me.Label201)
        Me.TabPage19.Controls.Add(Me.ddlCloudFtpVariablesFilename)
        Me.TabPage19.Controls.Add(Me.ddlCloudFtpVariablesFoldername)
        Me.TabPage19.Controls.Add(Me.txbCloudFtpFilename)
        Me.TabPage19.Controls.Add(Me.txbCloudFtpFoldername)
        Me.TabPage19.Controls.Add(Me.Label202)
        Me.TabPage19.Controls.Add(Me.Label203)
        Me.TabPage19.Controls.Add(Me.chbCloudFtpActiv)
        Me.TabPage19.Controls.Add(Me.txbCloudFtpServerAddress)
        Me.TabPage19.Controls.Add(Me.Label206)
        Me.TabPage19.Controls.Add(Me.chbCloudDeleteFileAfterProcess)
        Me.TabPage19.Controls.Add(Me.chbCloudGDriveRenameFileIfExist)
        Me.TabPage19.Controls.Add(Me.ddlCloudSharepointBaseFolder)
        Me.TabPage19.Controls.Add(Me.chbBlankPageSplitting)
        Me.TabPage19.Controls.Add(Me.txbDeletePagesWithSpecificTextRegEx3G)
        Me.TabPage19.Controls.Add(Me.txbDeletePagesWithSpecificTextRegEx3)
        Me.TabPage19.Controls.Add(Me.Label210)
        Me.TabPage19.Controls.Add(Me.txbDeletePagesWithSpecificTextRegEx2G)
        Me.TabPage19.Controls.Add(Me.txbDeletePagesWithSpecificTextRegEx2)
        Me.TabPage19.Controls.Add(Me.Label209)
        Me.TabPage19.Controls.Add(Me.txbDeletePagesWithSpecificTextRegEx1G)
        Me.TabPage19.Controls.Add(Me.Label208)
        Me.TabPage19.Controls.Add(Me.Label207)
        Me.TabPage19.Controls.Add(Me.txbDeletePagesWithSpecificTextRegEx1)
        Me.TabPage19.Controls.Add(Me.chbDeletePagesWithSpecificText)
        Me.TabPage19.Controls.Add(Me.lblEnt5)
        Me.TabPage19.Controls.Add(Me.chbPicFXEdgeEnhance)
        Me.TabPage19.Controls.Add(Me.ddlLoggedInUserFromVar)
        Me.TabPage19.Controls.Add(Me.lblLDAPLoggedInUSerFromVar)
        Me.pnlIpaInpunt.Controls.Add(Me.lblInputIntegration)
        Me.pnlIpaInpunt.Controls.Add(Me.lblIntegrationName)
        Me.pnlIpaInpunt.Controls.Add(Me.txbIpaDesktopClient_ProcessName)
        Me.pnlIpaInpunt.Controls.Add(Me.chbIpaDesktopClient_activ)
        Me.pnlIpaInpunt.Controls.Add(Me.chbCloudSharepointOnline)
        Me.pnlIpaInpunt.Controls.Add(Me.chbInputMoveFileAfterProcess)
        Me.pnlIpaInpunt.Controls.Add(Me.txbInputMoveFileAfterProcessFoldername)
        Me.pnlIpaInpunt.Controls.Add(Me.btnInputMoveFileAfterProcessSelectFolder)
        Me.pnlIpaInpunt.Controls.Add(Me.txbFileFormatNotConvertableFolder)
        Me.pnlIpaInpunt.Controls.Add(Me.Label214)
        Me.pnlIpaInpunt.Controls.Add(Me.Label213)
        Me.pnlIpaInpunt.Controls.Add(Me.txbFileFormatNotConvertableEmail)
        Me.pnlIpaInpunt.Controls.Add(Me.chbFileFormatNotConvertableAlwaysMail)
        Me.pnlIpaInpunt.Controls.Add(Me.chbChangeFolderOwner)
        Me.pnlIpaInpunt.Controls.Add(Me.Label216)
        Me.pnlIpaInpunt.Controls.Add(Me.txbBC7IsJobSplitterValue)
        Me.pnlIpaInpunt.Controls.Add(Me.chbBC7IsJobSplitter)
        Me.pnlXerox.Controls.Add(Me.Label211)
        Me.pnlXerox.Controls.Add(Me.Label212)
        Me.pnlXerox.Controls.Add(Me.Label217)
        Me.pnlXerox.Controls.Add(Me.txbXeroxEmbProcessname)
        Me.pnlXerox.Controls.Add(Me.chbXeroxEmbActive)
        Me.pnlXerox.Controls.Add(Me.ddlXeroxEmbAusgabefarbe)
        Me.pnlXerox.Controls.Add(Me.Label221)
        Me.pnlXerox.Controls.Add(Me.Label220)
        Me.pnlXerox.Controls.Add(Me.Label219)
        Me.pnlXerox.Controls.Add(Me.ddlXeroxEmbVorlagenaufdruck)
        Me.pnlXerox.Controls.Add(Me.Label218)
        Me.pnlXerox.Controls.Add(Me.txbXeroxEmbDescription)
        Me.pnlXerox.Controls.Add(Me.Label226)
        Me.pnlXerox.Controls.Add(Me.ddlXeroxEmbXst)
        Me.pnlXerox.Controls.Add(Me.Label225)
        Me.pnlXerox.Controls.Add(Me.ddlXeroxEmbVorlagenformat)
        Me.pnlXerox.Controls.Add(Me.Label223)
        Me.pnlXerox.Controls.Add(Me.Label222)
        Me.pnlXerox.Controls.Add(Me.ddlXeroxEmbAuflösung)
        Me.pnlXerox.Controls.Add(Me.Label228)
        Me.pnlXerox.Controls.Add(Me.ddlXeroxEmbOutputformat)
        Me.pnlXerox.Controls.Add(Me.Label227)
        Me.TabPage20.Controls.Add(Me.txbCloudWebdavPort)
        Me.TabPage20.Controls.Add(Me.Label232)
        Me.TabPage20.Controls.Add(Me.txbCloudWebdavUrl)
        Me.TabPage20.Controls.Add(Me.Label229)
        Me.TabPage20.Controls.Add(Me.txbCloudWebdavPassword)
        Me.TabPage20.Controls.Add(Me.Label230)
        Me.TabPage20.Controls.Add(Me.txbCloudWebdavUsername)
        Me.TabPage20.Controls.Add(Me.Label231)
        Me.TabPage20.Controls.Add(Me.chbCloudWebdavEnabled)
        Me.TabPage20.Controls.Add(Me.chbJustMoveInputfileToOutputfolder)
        Me.TabPage20.Controls.Add(Me.Label233)
        Me.pnlElneLin.Controls.Add(Me.chbDAenabled)
        Me.pnlElneLin.Controls.Add(Me.chbScaleImageEnabled)
        Me.pnlElneLin.Controls.Add(Me.Label238)
        Me.pnlElneLin.Controls.Add(Me.txbScaleImageWidthThreshold)
        Me.pnlElneLin.Controls.Add(Me.txbScaleImageHeightTarget)
        Me.pnlElneLin.Controls.Add(Me.Label236)
        Me.pnlElneLin.Controls.Add(Me.Label239)
        Me.pnlElneLin.Controls.Add(Me.txbScaleImageHeightThreshold)
        Me.pnlElneLin.Controls.Add(Me.txbScaleImageWidthTarget)
        Me.pnlElneLin.Controls.Add(Me.Label237)
        Me.pnlElneLin.Controls.Add(Me.Label235)
        Me.pnlElneLin.Controls.Add(Me.ddlScaleImageInterpolation)
        Me.pnlElneLin.Controls.Add(Me.Label240)
        Me.TabControl6.TabPages.Add(Me.tabImageEnhancementBasic)
        Me.TabControl6.TabPages.Add(Me.tabImageEnhancementScaleImages)
        Me.TabControl6.TabPages.Add(Me.tabImageEnhancementRemoveColors)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.Label164)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.Label246)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.Label245)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.Label244)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.Label243)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.Label242)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.Label241)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.txbScaleImageResolution)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.Label249)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.lblEnt2)
        Me.tabImageEnhancementRemoveColors.Controls.Add(Me.chbTMActive)
        Me.TabControl7.TabPages.Add(Me.TabNewTM)
        Me.TabControl7.TabPages.Add(Me.TabOldTM)
        Me.TabControl7.TabPages.Add(Me.tabPdfSecurity)
        Me.TabControl7.TabPages.Add(Me.TabPage21)
        Me.TabControl7.TabPages.Add(Me.TabPage22)
        Me.TabControl7.TabPages.Add(Me.TabPage23)
        Me.TabControl7.TabPages.Add(Me.TabPage10)
        Me.TabControl7.TabPages.Add(Me.TabPage24)
        Me.TabControl7.TabPages.Add(Me.TabPage25)
        Me.TabControl7.TabPages.Add(Me.TabPage26)
        Me.TabNewTM.Controls.Add(Me.txbTemplateManagerTemplateDB)
        Me.TabNewTM.Controls.Add(Me.Label250)
        Me.TabNewTM.Controls.Add(Me.chbTemplateManagerNutzen)
        Me.TabOldTM.Controls.Add(Me.Label101)
        Me.TabOldTM.Controls.Add(Me.DataGridView1)
        Me.TabOldTM.Controls.Add(Me.txbTemplateManagerTrainingspfad)
        Me.TabOldTM.Controls.Add(Me.Label254)
        Me.TabOldTM.Controls.Add(Me.txbTemplateManagerMinimumConfidence)
        Me.TabOldTM.Controls.Add(Me.Label253)
        Me.TabOldTM.Controls.Add(Me.txbTemplateManagerImageDB)
        Me.TabOldTM.Controls.Add(Me.Label252)
        Me.TabOldTM.Controls.Add(Me.txbTemplateManagerDoctypeDB)
        Me.TabOldTM.Controls.Add(Me.Label251)
        Me.TabOldTM.Controls.Add(Me.txbTemplateManagerEmail)
        Me.TabOldTM.Controls.Add(Me.Label255)
        Me.TabOldTM.Controls.Add(Me.pcbStartTemplateManager)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionCanModify)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionCanPrint)
        Me.tabPdfSecurity.Controls.Add(Me.txbPdfEncryptionOwnerPass)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionCanCopy)
        Me.tabPdfSecurity.Controls.Add(Me.Label257)
        Me.tabPdfSecurity.Controls.Add(Me.txbPdfEncryptionUserPass)
        Me.tabPdfSecurity.Controls.Add(Me.Label256)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionEnabled)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionCanFillFields)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionCanAddNotes)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionCanAssemble)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionCanCopyAccess)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfEncryptionCanPrintFull)
        Me.tabPdfSecurity.Controls.Add(Me.lblTifCompression)
        Me.tabPdfSecurity.Controls.Add(Me.ddlTifCompression)
        Me.tabPdfSecurity.Controls.Add(Me.chbAddMetafileToEmailAsAttachment)
        Me.tabPdfSecurity.Controls.Add(Me.chbPdfAdvancedImageCompressionColorDetection)
        Me.TabPage21.Controls.Add(Me.Label258)
        Me.TabPage21.Controls.Add(Me.Label260)
        Me.TabPage21.Controls.Add(Me.txbBC1IsJobSplitterValue)
        Me.TabPage21.Controls.Add(Me.Label261)
        Me.TabPage21.Controls.Add(Me.txbBC2IsJobSplitterValue)
        Me.TabPage21.Controls.Add(Me.Label262)
        Me.TabPage21.Controls.Add(Me.txbBC3IsJobSplitterValue)
        Me.TabPage21.Controls.Add(Me.Label263)
        Me.TabPage21.Controls.Add(Me.txbBC4IsJobSplitterValue)
        Me.TabPage21.Controls.Add(Me.Label264)
        Me.TabPage21.Controls.Add(Me.txbBC5IsJobSplitterValue)
        Me.TabPage21.Controls.Add(Me.Label265)
        Me.TabPage21.Controls.Add(Me.txbBC6IsJobSplitterValue)
        Me.TabPage21.Controls.Add(Me.Label266)
        Me.TabPage21.Controls.Add(Me.txbZUGFeRD_Profil)
        Me.TabPage21.Controls.Add(Me.chbZUGFeRD)
        Me.TabPage21.Controls.Add(Me.Label267)
        Me.TabPage21.Controls.Add(Me.txbEmbeddFileEmbeddedFilename)
        Me.TabPage21.Controls.Add(Me.Label268)
        Me.TabPage21.Controls.Add(Me.txbEmbeddFileExtension)
        Me.TabPage21.Controls.Add(Me.chbNoSecondMetafileIfScanToExistingPDF)
        Me.TabPage21.Controls.Add(Me.chbConvertXmlToPDFDeleteXml)
        Me.TabPage21.Controls.Add(Me.chbEmbeddFileInPdf)
        Me.TabPage21.Controls.Add(Me.chbEmbeddFileDeleteAfter)
        Me.TabPage21.Controls.Add(Me.Label269)
        Me.TabPage21.Controls.Add(Me.txbHelperBCConvert1bppTreshold)
        Me.TabPage21.Controls.Add(Me.Label270)
        Me.TabPage21.Controls.Add(Me.txbLDAPHomeDirExchange)
        Me.TabPage21.Controls.Add(Me.chbWriteXmlCopy)
        Me.TabPage21.Controls.Add(Me.chbBC6IsJobSplitter)
        Me.TabPage21.Controls.Add(Me.chbBC5IsJobSplitter)
        Me.TabPage21.Controls.Add(Me.chbBC4IsJobSplitter)
        Me.TabPage21.Controls.Add(Me.chbBC3IsJobSplitter)
        Me.TabPage21.Controls.Add(Me.chbBC2IsJobSplitter)
        Me.TabPage21.Controls.Add(Me.chbBC1IsJobSplitter)
        Me.TabPage21.Controls.Add(Me.chbDeleteOrgFilepathAfterProcess)
        Me.TabPage21.Controls.Add(Me.chbTheTextInEmailBody)
        Me.TabPage21.Controls.Add(Me.chbWriteMetaDateToPDF)
        Me.TabPage21.Controls.Add(Me.chbReadDatamatrixOnLastPage)
        Me.TabPage21.Controls.Add(Me.chbSAPExportfileANSI)
        Me.TabPage21.Controls.Add(Me.chbSwissQr)
        Me.TabPage21.Controls.Add(Me.btnTMPath1)
        Me.TabPage21.Controls.Add(Me.btnTMPath4)
        Me.TabPage21.Controls.Add(Me.btnTMPath3)
        Me.TabPage21.Controls.Add(Me.btnTMPath2)
        Me.TabPage21.Controls.Add(Me.lblLDAPAdditionalField)
        Me.TabPage21.Controls.Add(Me.txbLDAPAdditionalField)
        Me.TabPage22.Controls.Add(Me.btnSelectWatchedFolder)
        Me.TabPage22.Controls.Add(Me.txbWatchedFolderToAdd)
        Me.TabPage22.Controls.Add(Me.Label259)
        Me.TabPage22.Controls.Add(Me.pcbDeleteWatchedFolder)
        Me.TabPage22.Controls.Add(Me.pcbAddWatchedFolder)
        Me.TabPage22.Controls.Add(Me.lstWatchedFolder)
        Me.TabPage22.Controls.Add(Me.Label271)
        Me.TabPage22.Controls.Add(Me.Label273)
        Me.TabPage22.Controls.Add(Me.Label272)
        Me.TabPage22.Controls.Add(Me.ddlDocStoreBox)
        Me.TabPage22.Controls.Add(Me.ddlDocStoreRoom)
        Me.TabPage22.Controls.Add(Me.ddlDocStoreDoctype)
        Me.TabPage22.Controls.Add(Me.Label274)
        Me.TabPage22.Controls.Add(Me.txbDocstorePassword)
        Me.TabPage22.Controls.Add(Me.txbDocstoreUsername)
        Me.TabPage23.Controls.Add(Me.chbPDFUseMRCCompression)
        Me.TabPage23.Controls.Add(Me.lblCompression)
        Me.TabPage23.Controls.Add(Me.chbQualAllGray)
        Me.TabPage23.Controls.Add(Me.lblPack3)
        Me.TabPage23.Controls.Add(Me.lblPack2)
        Me.TabPage23.Controls.Add(Me.lblPack1)
        Me.TabPage23.Controls.Add(Me.txbScaleFactor)
        Me.TabPage23.Controls.Add(Me.lblPackScale)
        Me.TabPage23.Controls.Add(Me.chbQualAllBW)
        Me.TabPage23.Controls.Add(Me.txbQualGray)
        Me.TabPage23.Controls.Add(Me.txbQualColor)
        Me.TabPage23.Controls.Add(Me.lblPackQualGray)
        Me.TabPage23.Controls.Add(Me.lblPackQualColor)
        Me.TabPage23.Controls.Add(Me.chbPackPDF)
        Me.TabPage23.Controls.Add(Me.chbLanguageV6)
        Me.TabPage23.Controls.Add(Me.lblOcrLanguanges)
        Me.TabPage23.Controls.Add(Me.chbFaxDeleteProcessedFileAfterFax)
        Me.TabPage23.Controls.Add(Me.chbExtendMetadataFileIfExists)
        Me.TabPage23.Controls.Add(Me.chbOverwriteMetadataFileIfExists)
        Me.pnlIpaMetadata.Controls.Add(Me.ddlIPAMetadataSelector)
        Me.pnlIpaMetadata.Controls.Add(Me.txbIPAMetadataSelector)
        Me.TabPage10.Controls.Add(Me.chbToccoStoreInTocco)
        Me.TabPage10.Controls.Add(Me.txbToccoXBusinessHeader)
        Me.TabPage10.Controls.Add(Me.Label34)
        Me.TabPage10.Controls.Add(Me.txbToccoUrl)
        Me.TabPage10.Controls.Add(Me.Label234)
        Me.TabPage10.Controls.Add(Me.txbToccoApiKey)
        Me.TabPage10.Controls.Add(Me.Label247)
        Me.TabPage10.Controls.Add(Me.txbToccoUser)
        Me.TabPage10.Controls.Add(Me.Label248)
        Me.TabPage10.Controls.Add(Me.btnToccoTestConnection)
        Me.TabPage10.Controls.Add(Me.txbToccoInfoMail)
        Me.TabPage10.Controls.Add(Me.Label275)
        Me.TabPage24.Controls.Add(Me.txbVitecInfoMail)
        Me.TabPage24.Controls.Add(Me.Label276)
        Me.TabPage24.Controls.Add(Me.chbVitecStoreInVitec)
        Me.TabPage24.Controls.Add(Me.Label277)
        Me.TabPage24.Controls.Add(Me.txbVitecUrl)
        Me.TabPage24.Controls.Add(Me.Label278)
        Me.TabPage24.Controls.Add(Me.txbVitecPass)
        Me.TabPage24.Controls.Add(Me.Label279)
        Me.TabPage24.Controls.Add(Me.txbVitecUser)
        Me.TabPage24.Controls.Add(Me.Label280)
        Me.TabPage24.Controls.Add(Me.chbVitecAdvertise)
        Me.TabPage24.Controls.Add(Me.lblTifRes2)
        Me.TabPage24.Controls.Add(Me.lblTifRes1)
        Me.TabPage24.Controls.Add(Me.ddlDPIConvert2TIF)
        Me.TabPage24.Controls.Add(Me.txbToccoResourcePk)
        Me.TabPage24.Controls.Add(Me.Label123)
        Me.TabPage25.Controls.Add(Me.btnOmrTemplateCreator)
        Me.TabPage25.Controls.Add(Me.Label281)
        Me.TabPage25.Controls.Add(Me.Label169)
        Me.TabPage25.Controls.Add(Me.txbOmrCsvFilePath)
        Me.TabPage25.Controls.Add(Me.Label282)
        Me.TabPage25.Controls.Add(Me.lblEnt6)
        Me.TabPage26.Controls.Add(Me.btnOneDriveCreateAccessToken)
        Me.TabPage26.Controls.Add(Me.txbOneDriveClientID)
        Me.TabPage26.Controls.Add(Me.Label283)
        Me.TabPage26.Controls.Add(Me.txbOneDrivePath)
        Me.TabPage26.Controls.Add(Me.Label285)
        Me.TabPage26.Controls.Add(Me.txbOneDriveSecretValue)
        Me.TabPage26.Controls.Add(Me.Label284)
        Me.TabPage26.Controls.Add(Me.txbOneDriveMsGraphAzureAdJson)
        Me.TabPage26.Controls.Add(Me.chbOneDriveActive)
        Me.TabPage26.Controls.Add(Me.Label286)
        Me.TabPage26.Controls.Add(Me.Label287)
        Me.TabPage26.Controls.Add(Me.ddlCloudOneDriveVariablesFilename)
        Me.TabPage26.Controls.Add(Me.Label137)
        Me.TabPage26.Controls.Add(Me.chbWatchMailbox)
        Me.TabControl8.TabPages.Add(Me.TabPage27)
        Me.TabControl8.TabPages.Add(Me.TabPage28)
        Me.TabControl8.TabPages.Add(Me.TabPage29)
        Me.TabPage27.Controls.Add(Me.Label136)
        Me.TabPage27.Controls.Add(Me.txbCheckMailEveryXSeconds)
        Me.TabPage27.Controls.Add(Me.Label135)
        Me.TabPage27.Controls.Add(Me.Label134)
        Me.TabPage27.Controls.Add(Me.btnTestMailSettings)
        Me.TabPage27.Controls.Add(Me.ddlServertyp)
        Me.TabPage27.Controls.Add(Me.Label129)
        Me.TabPage27.Controls.Add(Me.chbSSL)
        Me.TabPage27.Controls.Add(Me.Label131)
        Me.TabPage27.Controls.Add(Me.txbPass)
        Me.TabPage27.Controls.Add(Me.Label132)
        Me.TabPage27.Controls.Add(Me.txbUser)
        Me.TabPage27.Controls.Add(Me.Label133)
        Me.TabPage27.Controls.Add(Me.txbMailServer)
        Me.TabPage29.Controls.Add(Me.Label157)
        Me.TabPage29.Controls.Add(Me.txbEmailAttachmentMinimumSize)
        Me.TabPage29.Controls.Add(Me.Label158)
        Me.TabPage29.Controls.Add(Me.chbEmail_DownloadAttachmentsWhenFileFormatShouldNotBeWatchted)
        Me.TabPage29.Controls.Add(Me.Label29)
        Me.TabPage29.Controls.Add(Me.txbChangeEmailSubjectTo)
        Me.TabPage29.Controls.Add(Me.ddlChangeEmailSubjectTo)
        Me.TabPage29.Controls.Add(Me.lblIMAPFolder)
        Me.TabPage29.Controls.Add(Me.txbEmailImapMoveToFolder)
        Me.TabPage29.Controls.Add(Me.Label215)
        Me.TabPage29.Controls.Add(Me.txbEmailSaveAttachmentsInSeperateFolderName)
        Me.TabPage29.Controls.Add(Me.ddlVarEmailSaveAttachmentsInSeperateFolderName)
        Me.TabPage29.Controls.Add(Me.chbEmailSaveAttachmentsInSeperateFolder)
        Me.TabPage29.Controls.Add(Me.chbAttachMailbodyToFile)
        Me.TabPage29.Controls.Add(Me.chbGetAlsoBodyOfEmail)
        Me.TabPage29.Controls.Add(Me.chbDeleteMailAfterProcess)
        Me.TabPage29.Controls.Add(Me.chbEmailExtFilter_activ)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label294)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label293)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label292)
        Me.pnlEmailExtFilter.Controls.Add(Me.txbEmailExtFilter_RefusedBody)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label291)
        Me.pnlEmailExtFilter.Controls.Add(Me.txbEmailExtFilter_RefusedSubject)
        Me.pnlEmailExtFilter.Controls.Add(Me.chbEmailExtFilter_SendRefusedBackToSender)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label290)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label289)
        Me.pnlEmailExtFilter.Controls.Add(Me.txbEmailExtFilter_AddEmailsForRefused)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label288)
        Me.pnlEmailExtFilter.Controls.Add(Me.txbEmailExtFilter_WhitelistFormats)
        Me.pnlEmailExtFilter.Controls.Add(Me.txbEmailExtFilter_AllowedFormats)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label138)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label295)
        Me.pnlEmailExtFilter.Controls.Add(Me.txbEmailExtFilter_MinNoAttachments)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label297)
        Me.pnlEmailExtFilter.Controls.Add(Me.Label296)
        Me.pnlEmailExtFilter.Controls.Add(Me.txbEmailExtFilter_MaxNoAttachments)
        Me.TabControl9.TabPages.Add(Me.TabPage30)
        Me.TabControl9.TabPages.Add(Me.TabPage31)
        Me.TabControl9.TabPages.Add(Me.TabPage32)
        Me.TabControl9.TabPages.Add(Me.TabPage33)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessO365OAuthToken)
        Me.TabPage31.Controls.Add(Me.Label298)
        Me.TabPage31.Controls.Add(Me.btnGetEmailsInProcessO365OAuthSignOut)
        Me.TabPage31.Controls.Add(Me.btnGetEmailsInProcessO365OAuthConnect)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessO365OAuthClientId)
        Me.TabPage31.Controls.Add(Me.Label130)
        Me.TabPage31.Controls.Add(Me.txbEmailExtFilter_SendBackInCaseProblematicSender)
        Me.TabPage31.Controls.Add(Me.Label300)
        Me.TabPage31.Controls.Add(Me.txbEmailExtFilter_ListOfProblematicSenders)
        Me.TabPage31.Controls.Add(Me.Label299)
        Me.TabPage31.Controls.Add(Me.ddlDocStoreAkte)
        Me.TabPage31.Controls.Add(Me.Label302)
        Me.TabPage31.Controls.Add(Me.ddlDocStoreDataset)
        Me.TabPage31.Controls.Add(Me.ddlDocStoreObject)
        Me.TabPage31.Controls.Add(Me.Label301)
        Me.TabPage31.Controls.Add(Me.chbEmailSplitAttachment)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessFrom)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessTo)
        Me.TabPage31.Controls.Add(Me.rdbGetEmailsInProcessNoEmailServerIMAP)
        Me.TabPage31.Controls.Add(Me.rdbGetEmailsInProcessUseIMAP)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessIMAPServer)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessIMAPPort)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessIMAPUsername)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessIMAPPassword)
        Me.TabPage31.Controls.Add(Me.rdbGetEmailsInProcessUseOAUTH2)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessOAUTH2ClientID)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessOAUTH2ClientSecret)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessOAUTH2TenantID)
        Me.TabPage31.Controls.Add(Me.rdbGetEmailsInProcessNoEmailServerPOP3)
        Me.TabPage31.Controls.Add(Me.rdbGetEmailsInProcessUsePOP3)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessPOP3Server)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessPOP3Port)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessPOP3Username)
        Me.TabPage31.Controls.Add(Me.txbGetEmailsInProcessPOP3Password)
        Me.TabPage32.Controls.Add(Me.txbEGeckoOrganisationunit)
        Me.TabPage32.Controls.Add(Me.Label303)
        Me.TabPage32.Controls.Add(Me.chbEGeckoStoreInEGecko)
        Me.TabPage32.Controls.Add(Me.txbEGeckoUri)
        Me.TabPage32.Controls.Add(Me.Label305)
        Me.TabPage32.Controls.Add(Me.txbEGeckoPassword)
        Me.TabPage32.Controls.Add(Me.Label306)
        Me.TabPage32.Controls.Add(Me.txbEGeckoUsername)
        Me.TabPage32.Controls.Add(Me.Label307)
        Me.TabPage32.Controls.Add(Me.chbFillAllBarcodesInDocument)
        Me.TabPage33.Controls.Add(Me.btnEfaliaTest)
        Me.TabPage33.Controls.Add(Me.txbEfaliaBanetteId)
        Me.TabPage33.Controls.Add(Me.Label304)
        Me.TabPage33.Controls.Add(Me.chbEfaliaActive)
        Me.TabPage33.Controls.Add(Me.txbEfaliaUri)
        Me.TabPage33.Controls.Add(Me.Label309)
        Me.TabPage33.Controls.Add(Me.txbEfaliaPass)
        Me.TabPage33.Controls.Add(Me.Label310)
        Me.TabPage33.Controls.Add(Me.txbEfaliaUser)
        Me.TabPage33.Controls.Add(Me.Label311)
        Me.TabPage33.Controls.Add(Me.txbEfaliaGabaritId)
        Me.TabPage33.Controls.Add(Me.Label308)
        Me.TabPage33.Controls.Add(Me.chbConvertXmlToPDF)
        Me.tbpKI.Controls.Add(Me.TabControl10)
        Me.tbpKI.Controls.Add(Me.TabControl11)
        Me.TabControl10.TabPages.Add(Me.tbpKiGenerelleEinstellungen)
        Me.TabControl10.TabPages.Add(Me.tbpKiPrompt)
        Me.TabControl10.TabPages.Add(Me.tbpKiBatchSplit)
        Me.tbpKiBatchSplit.Controls.Add(Me.ddlChatGptKiModell)
        Me.tbpKiBatchSplit.Controls.Add(Me.Label314)
        Me.tbpKiBatchSplit.Controls.Add(Me.txbChatGptWordLimit)
        Me.tbpKiBatchSplit.Controls.Add(Me.Label313)
        Me.tbpKiBatchSplit.Controls.Add(Me.txbChatGptTemperature)
        Me.tbpKiBatchSplit.Controls.Add(Me.Label312)
        Me.tbpKiBatchSplit.Controls.Add(Me.chbChatGtpRecognizeDoctype)
        Me.tbpKiBatchSplit.Controls.Add(Me.linkChatGPTPrvacy)
        Me.tbpKiBatchSplit.Controls.Add(Me.chbChatGptAcceptPrivacy)
        Me.tbpKiBatchSplit.Controls.Add(Me.btnTestChatGPT)
        Me.tbpKiBatchSplit.Controls.Add(Me.txbChatGptPrompt)
        Me.tbpKiBatchSplit.Controls.Add(Me.Label318)
        Me.tbpKiBatchSplit.Controls.Add(Me.Label322)
        Me.tbpKiBatchSplit.Controls.Add(Me.chbAiBatchEnabled)
        Me.tbpKiBatchSplit.Controls.Add(Me.txbAiBatchHoldVariables)
        Me.tbpKiBatchSplit.Controls.Add(Me.Label315)
        Me.tbpKiBatchSplit.Controls.Add(Me.Label316)
        Me.tbpKiBatchSplit.Controls.Add(Me.txbAiBatchAdditionalInfo)
        Me.tbpKiBatchSplit.Controls.Add(Me.btnAiBatchStoreFolder)
        Me.tbpKiBatchSplit.Controls.Add(Me.Label317)
        Me.tbpKiBatchSplit.Controls.Add(Me.txbAiBatchStoreFolder)
        Me.tbpKiBatchSplit.Controls.Add(Me.chbEmailDownloadEmlMsg)
        Me.TabControl11.TabPages.Add(Me.tabEml)
        Me.TabControl11.TabPages.Add(Me.tabAttachments)
        Me.TabControl11.TabPages.Add(Me.tbpKiDocumentSplitting)
        Me.tabAttachments.Controls.Add(Me.Label319)
        Me.tabAttachments.Controls.Add(Me.lblAiCost)
        Me.tabAttachments.Controls.Add(Me.lblAiBudget)
        Me.tabAttachments.Controls.Add(Me.Label320)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.chbAiBatchSplit)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.Label321)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.ddlChatGptKIAufgabe)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.Label323)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.ddlGetEmailsInProcessSelectedImapFolder)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.Label324)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.btnCloudSharePointTestConnection)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.txbCloudSharePointTenantID)
        Me.tbpKiDocumentSplitting.Controls.Add(Me.Label325)
        Me.tbpKiGenerelleEinstellungen.Controls.Add(Me.txbOpenApiKey)
        Me.Controls.Add(Me.SplitContainerMain)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1280, 760)
        Me.Name = "Form1"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
