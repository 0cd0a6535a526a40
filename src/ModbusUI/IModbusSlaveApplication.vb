Namespace ModbusUI
    ''' <summary>
    ''' Ciò che il modulo Modbus usa dell'applicazione (ModbusSlaveApplication).
    ''' </summary>
    Public Interface IModbusSlaveApplication
        ReadOnly Property DriverAvviato As Boolean
        ReadOnly Property HTMLHelp As Landador.Configurazione.HTMLHelp
        ReadOnly Property Logger As Landador.McLog.Log
        Property Modificato As Boolean
        ReadOnly Property Icon As System.Drawing.Icon
        ReadOnly Property Project As IModbusSlaveProject
        Property MainForm As IModbusSlaveForm
    End Interface

    ''' <summary>
    ''' Il progetto visto dal modulo Modbus (Driver.Project).
    ''' </summary>
    Public Interface IModbusSlaveProject
        Property AppName As String
        Property Version As String
        Property DateTime As String
        ReadOnly Property Slaves As Landador.Modbus.ModbusSlaves
        ReadOnly Property Mappings As List(Of Landador.Mapping.Mapping)
        ReadOnly Property DictionaryVars As Dictionary(Of Landador.Modbus.Variable, Landador.Mapping.Mapping)
    End Interface

    ''' <summary>
    ''' La finestra principale del modulo (frmMBSlave).
    ''' </summary>
    Public Interface IModbusSlaveForm
    End Interface
End Namespace
