''' <summary>Program art and switches. The art is a blank placeholder made in code.</summary>
Public NotInheritable Class AssemblyVersion
    Public Shared ReadOnly Property Icon As Icon = Drawing.Icon.FromHandle(New Bitmap(32, 32).GetHicon())
    Public Shared ReadOnly Property LogoAbout As Image = New Bitmap(128, 64)
    ''' <summary>Shows the CSV import/export menus.</summary>
    Public Shared ReadOnly Property ImportEnabled As Boolean = True
End Class

''' <summary>UI language. IT/EN are the same values under the short names the code also uses.</summary>
Public Enum Languages
    Italiano = 0
    English = 1
    IT = Italiano
    EN = English
End Enum

''' <summary>Product ids for the update check.</summary>
Public NotInheritable Class LTUGUID
    Public Shared ReadOnly S7Net2Modbus As New Guid("5b0d7c1e-2f43-4a8e-9c61-7d2e94b3a015")
End Class

''' <summary>Placement of a window and the widths of its lists, saved with the settings.</summary>
Public Class ImpostazioniFinestra
    Public Property WindowState As FormWindowState
    Public Property Left As Integer
    Public Property Top As Integer
    Public Property Width As Integer
    Public Property Height As Integer
    Public Property PosSplitter As Integer
    Public Property LogColumnsWidths As New List(Of Integer)
    Public Property VarColumnsWidths As New List(Of Integer)
    Public Property ConnColumnsWidths As New List(Of Integer)
End Class
