' Declares the state of the application's main window as a Windows Forms form that implements
' ILandadorFormMain. It holds the controls from the designer: a tree view beside a splitter, a tab
' control with variable, log and status pages, a menu strip with file, edit, add and tools items,
' a tray icon, a timer, server information labels and value save or load buttons. Alongside them
' sit private fields for the application object, the current project file name, an internal
' clipboard list, saved window bounds, grid sorting and a typed variables table. Every field
' starts at its type's default value, apart from the clipboard list, which is created with the
' form.
Imports Landador.Controlli
Imports Landador.Utils
Imports Landador.Finestre.Variabili
Imports System.ServiceModel
Imports Landador.Configurazione
Imports Landador.MessaggiWCF
Imports System.ServiceProcess
Imports System.IO
Imports System.Drawing.Printing
Imports Landador.Win32.Functions
Imports System.Threading
Imports Landador.S7Project
Imports Landador.Win32
Imports Landador.S7Project.DataSet.VariablesDS
Imports Landador.Driver
Imports Landador.Modbus
Imports System.Configuration.Install

Namespace Finestre
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Friend Class frmMain
        Inherits System.Windows.Forms.Form
        Implements ILandadorFormMain

        'Attributi
        Private Const NO_NAME As String = "__NO_NAME__"
        ''' <summary>
        ''' Reference to the application object. It stays Nothing until something assigns it, so any
        ''' member that reads it has to run after that assignment.
        ''' </summary>
        Private mLandadorApplication As Landador.LandadorApplication
        ''' <summary>
        ''' Holds the current project file name. As a String it starts as Nothing, which is a
        ''' different value from the NO_NAME marker constant declared above, so code testing for one
        ''' will not match the other.
        ''' </summary>
        Private mNomeFile As String
        ''' <summary>
        ''' Created together with the form, so it is never Nothing on a new instance. Because it is
        ''' an untyped ArrayList, items read back from it have to be cast to their own type.
        ''' </summary>
        Private mAppunti As New ArrayList
        ''' <summary>
        ''' Integer counter that starts at zero for each new form instance.
        ''' </summary>
        Private mClicks As Integer
        ''' <summary>
        ''' Flag that starts False on each new form.
        ''' </summary>
        Private mIsColumnResizing As Boolean
        ''' <summary>
        ''' Upper bound of 20 entries for the recent-files list. As a Const, its value is
        ''' substituted at compile time wherever it is used.
        ''' </summary>
        Private Const MAX_FILE_RECENTI As Integer = 20


#Region " Windows Form Designer generated code "

        ''' <summary>
        ''' Four integers for a left, top, width and height, all zero until assigned. They are
        ''' separate from the form's own Bounds, so they can keep a position and size other than the
        ''' current one.
        ''' </summary>
        Private mNormalLeft As Integer
        Private mNormalTop As Integer
        Private mNormalWidth As Integer
        Private mNormalHeight As Integer

        'Indica lo stato precedente della form       

        'Required by the Windows Form Designer
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' These controls are declared WithEvents so that Handles clauses can attach to them.
        ''' Assigning a new object to one of these fields detaches the handlers from the old object
        ''' and attaches them to the new one.
        ''' </summary>
        Friend WithEvents pnlSX As System.Windows.Forms.Panel
        Friend WithEvents TV As Landador.Controlli.TreeViewEx
        Friend WithEvents Splitter As System.Windows.Forms.Splitter
        Friend WithEvents Timer1Secondo As System.Windows.Forms.Timer
        Friend WithEvents TabControl As Landador.Controlli.TabControlEx
        Friend WithEvents tpVariabili As System.Windows.Forms.TabPage
        Friend WithEvents tpLog As System.Windows.Forms.TabPage
        ''' <summary>
        ''' Tray icon component, shown in the notification area while its Visible property is True.
        ''' </summary>
        Friend WithEvents NI As System.Windows.Forms.NotifyIcon
        Friend WithEvents mnuStrip As System.Windows.Forms.MenuStrip
        Friend WithEvents msFile As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msFileNuovo As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msFileApri As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msFileSalva As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msFileSalvaConNome As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msFileSep1 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents msFileProgettiRecenti As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msFileSep2 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents msFileImporta As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msFileGeneraDBF As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msFileSep3 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents msFileEsci As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msEdit As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msEditTaglia As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msEditCopia As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msEditIncolla As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msEditSep1 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents msEditProprietà As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msEditElimina As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msAdd As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msAddConnessione As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msAddVariabile As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msStrumenti As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msStrumentiConfigServer As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents tpStato As System.Windows.Forms.TabPage
        Friend WithEvents msAddSep1 As System.Windows.Forms.ToolStripSeparator
        Friend WithEvents msAddModbusSlave As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msAddMapping As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents tsModbusSlave As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsMapping As System.Windows.Forms.ToolStripButton
        Friend WithEvents tsSep5 As System.Windows.Forms.ToolStripSeparator
        ''' <summary>
        ''' Log viewer control from the McLog library, declared with the other designer controls.
        ''' </summary>
        Friend WithEvents ctlLogger As Landador.McLog.LoggerControl
        Friend WithEvents msFileImportaTIA As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents msStrumentiTopMost As System.Windows.Forms.ToolStripMenuItem
        Friend WithEvents pnlSX_TV As Panel
        Friend WithEvents msAiutoUpdate As ToolStripMenuItem
        Friend WithEvents pnlInfoServer As System.Windows.Forms.Panel
        Friend WithEvents lblOpcClient As System.Windows.Forms.Label
        Friend WithEvents lblOpcClientLbl As System.Windows.Forms.Label
        Friend WithEvents lblLicensePoint As System.Windows.Forms.Label
        Friend WithEvents lblUsedPoint As System.Windows.Forms.Label
        Friend WithEvents lblLicensePointLbl As System.Windows.Forms.Label
        Friend WithEvents lblUsedPointLbl As System.Windows.Forms.Label
        Friend WithEvents pnlSaveValue As Panel
        ''' <summary>
        ''' Buttons of the custom ButtonEx2 type for saving, loading and writing values, declared
        ''' next to the pnlSaveValue panel field.
        ''' </summary>
        Friend WithEvents btnSalvaValori As ButtonEx2
        Friend WithEvents btnCaricaValori As ButtonEx2
        Friend WithEvents btnScriviValori As ButtonEx2
        Friend WithEvents btnSalvaValoriConNome As ButtonEx2
        Friend WithEvents btnCaricaValoriCorrente As ButtonEx2
        Friend WithEvents lblFileValoriAttualeLbl As Label
        Friend WithEvents lblFileValoriAttuale As Label
        Friend WithEvents btnCancellaNuoviValori As ButtonEx2
        Friend WithEvents btnScriviValoriSoloRighe As ButtonEx2
        Friend WithEvents pnlInfo As Panel
        Friend WithEvents slVer As ToolStripStatusLabel
        Friend WithEvents msAddSep2 As ToolStripSeparator
        Friend WithEvents msAddDatabase As ToolStripMenuItem
        Friend WithEvents msAddMappingDatabase As ToolStripMenuItem
        Friend WithEvents tsMappingDatabase As ToolStripButton
        Friend WithEvents tsDatabase As ToolStripButton
        Friend WithEvents tsSep6 As ToolStripSeparator
        Friend WithEvents msStrumentiOpzioniOPC As System.Windows.Forms.ToolStripMenuItem
#End Region
        ''' <summary>
        ''' Fixed value of 200. As a Const it is substituted at compile time and cannot change while
        ''' the program runs.
        ''' </summary>
        Private Const IntervalTimerChiusura As Integer = 200
#Region "Proprietà"
        ''' <summary>
        ''' Starts False for each new form instance.
        ''' </summary>
        Private mWriteDisabled As Boolean
#End Region

        'Importazione e esportazione delle variabili      
        ''' <summary>
        ''' The header IMP_EXP_INTESTAZIONE is hard-coded with ";" between its ten field names. This separator has
        ''' to stay the same character, or a header written or checked with it would no longer split
        ''' into the same ten columns as the data rows.
        ''' </summary>
        Private Const IMP_EXP_SEP = ";"
        'Gestione del sorting della griglia delle variabili
        Private mSortingCol As Integer
        ''' <summary>
        ''' Typed table from the generated VariablesDS dataset, with its rows and columns defined by
        ''' that dataset. It is Nothing until assigned.
        ''' </summary>
        Private mVarTable As Landador.S7Project.DataSet.VariablesDS.VariablesDataTable

    End Class

End Namespace
