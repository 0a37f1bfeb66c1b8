' Turns a DataRow into a dictionary from column name to value, and declares a delegate that takes
' a connection flag and a message.
Partial Public Class frmExportData
    Inherits System.Windows.Forms.Form

#Region "Class"
    Friend Class HashClass
        Public Function ToReturnDic(r As DataRow) As Dictionary(Of String, Object)
            ' Values are the raw cell objects, DBNull included.
            Return r.Table.Columns.Cast(Of DataColumn).Select(Function(c) New KeyValuePair(Of String, Object)(c.ColumnName, r(c.Ordinal))).ToDictionary(Function(k) k.Key, Function(v) v.Value)
        End Function
    End Class

    Private Delegate Sub SwitchDelegate(lConnected As Boolean, lMessage As String)
#End Region
End Class
