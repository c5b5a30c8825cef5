' Stand-in for WMI (System.Management), whose searchers Mono does not implement: the
' win32_logicaldisk queries the program sends are answered from System.IO.DriveInfo (deviceid,
' DriveType, VolumeName, Size, FreeSpace). Only the members that the program calls.
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Namespace Global.System.Management

    Public Class ObjectQuery
        Friend ReadOnly strQuery As String
        Public Sub New(ByVal query As String)
            strQuery = query
        End Sub
    End Class

    Public Class SelectQuery
        Inherits ObjectQuery
        Public Sub New(ByVal queryOrClassName As String)
            MyBase.New(queryOrClassName)
        End Sub
    End Class

    Public Class ManagementObjectSearcher

        Private ReadOnly objQuery As ObjectQuery

        Public Sub New(ByVal query As ObjectQuery)
            objQuery = query
        End Sub

        ''' <summary>
        ''' The logical disks that meet the query's WHERE: conditions name = value joined by OR.
        ''' </summary>
        Public Function [Get]() As List(Of ManagementObject)
            ' Unlike WMI, the class the query selects from is ignored: every query is answered
            ' from the drives DriveInfo lists, and the result is a List instead of a
            ' ManagementObjectCollection.
            Dim lstDisks As New List(Of ManagementObject)
            Dim strWhere As String = Regex.Match(objQuery.strQuery, "\bwhere\b(.*)$", RegexOptions.IgnoreCase).Groups(1).Value
            For Each objDrive As IO.DriveInfo In IO.DriveInfo.GetDrives()
                Dim objDisk As New ManagementObject(objDrive)
                Dim bolMatch As Boolean = strWhere.Trim() = ""
                For Each strCondition As String In Regex.Split(strWhere, "\bor\b", RegexOptions.IgnoreCase)
                    Dim m As Match = Regex.Match(strCondition, "(\w+)\s*=\s*'?([^']*?)'?\s*$")
                    If m.Success AndAlso String.Equals(CStr(objDisk.Properties(m.Groups(1).Value).Value), m.Groups(2).Value, StringComparison.OrdinalIgnoreCase) Then bolMatch = True
                Next
                If bolMatch Then lstDisks.Add(objDisk)
            Next
            Return lstDisks
        End Function

    End Class

    Public Class ManagementObject

        Public ReadOnly Properties As New PropertyDataCollection

        ''' <summary>
        ''' The disk a path such as win32_logicaldisk.deviceid="X" names.
        ''' </summary>
        Public Sub New(ByVal path As String)
            Me.New(New IO.DriveInfo(Regex.Match(path, "deviceid=""(.*)""", RegexOptions.IgnoreCase).Groups(1).Value))
        End Sub

        Friend Sub New(ByVal objDrive As IO.DriveInfo)
            Properties.Add(New PropertyData("deviceid", objDrive.Name))
            ' DriveInfo's DriveType numbers are Win32_LogicalDisk's.
            Properties.Add(New PropertyData("DriveType", CUInt(objDrive.DriveType)))
            Dim bolReady As Boolean = objDrive.IsReady
            Properties.Add(New PropertyData("VolumeName", If(bolReady, objDrive.VolumeLabel, Nothing)))
            ' A drive that isn't ready gets Size and FreeSpace of 0 here, where Win32_LogicalDisk
            ' gives null.
            Properties.Add(New PropertyData("Size", If(bolReady, CULng(objDrive.TotalSize), 0UL)))
            Properties.Add(New PropertyData("FreeSpace", If(bolReady, CULng(objDrive.AvailableFreeSpace), 0UL)))
        End Sub

    End Class

    Public Class PropertyDataCollection
        Inherits List(Of PropertyData)

        Default Public Overloads ReadOnly Property Item(ByVal propertyName As String) As PropertyData
            Get
                ' A name that isn't in the list gives Nothing in this stub, where
                ' System.Management throws a ManagementException.
                Return Find(Function(p) String.Equals(p.Name, propertyName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

    End Class

    Public Class PropertyData
        Public ReadOnly Name As String
        Public ReadOnly Value As Object
        Friend Sub New(ByVal strName As String, ByVal objValue As Object)
            Name = strName
            Value = objValue
        End Sub
    End Class

End Namespace
