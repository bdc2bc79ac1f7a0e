''' <summary>
''' Exposes mobile device operations to COM clients through a clsDB helper handed to the
''' constructor: it queues commands, sets a device's status, and reads location history, data usage,
''' device details and installed apps. Each method builds a SQL string from its arguments and runs
''' it through that helper. Reads return a DataSet and writes return the helper's integer result.
''' sendCommand first reads the caller's group policy through a stored procedure and inserts the
''' command only if CanSendCommand finds the required permission bit. GetInstalledApps reads the
''' device's OsType and then runs the Android or iOS query, and every method rethrows any exception
''' to its caller.
''' </summary>
<ComClass(clsMobileDevice.ClassId, clsMobileDevice.InterfaceId, clsMobileDevice.EventsId)> _
Public Class clsMobileDevice

    ''' <summary>
    ''' These three GUIDs feed the ComClass attribute as the class, interface and events
    ''' identifiers, so changing them alters the identity COM clients see.
    ''' </summary>
    Public Const ClassId As String = "29B3980C-62A3-4576-9338-C8ED55FAF259"
    Public Const InterfaceId As String = "2B0413AE-01D3-48E5-AE94-B5B59F591B08"
    Public Const EventsId As String = "9A62D1CF-FF3D-433C-B604-1FDF58FECD26"

    ''' <summary>
    ''' Each permission is a distinct power of two, so a group policy is a bitmask that holds
    ''' several at once; a policy of 5, for example, holds EditConfig (1) and SendInventoryCommands
    ''' (4).
    ''' </summary>
    Public Const GroupPermissionEditConfig As Integer = 1
    Public Const GroupPermissionEditInformation As Integer = 2
    Public Const GroupPermissionSendInventoryCommands As Integer = 4
    Public Const GroupPermissionSendControlCommands As Integer = 8
    Public Const GroupPermissionEditSendWipeCommand As Integer = 16
    Public Const GroupPermissionEditInstallApps As Integer = 32
    Public Const GroupPermissionEditAccessHistory As Integer = 64
    Public Const GroupPermissionEditViewCommands As Integer = 128
    Public Const GroupPermissionScheduleScripts As Integer = 256

#Region "Variables"
    ''' <summary>
    ''' The constructor supplies this database helper and every query runs through it; the class
    ''' never creates or closes it.
    ''' </summary>
    Dim m_objDB As clsDB
#End Region

    Public Sub New(ByVal db As clsDB)
        m_objDB = db
    End Sub

    Public Function sendCommand(ByVal argUserID As Integer, ByVal MobileID As Integer, ByVal CmdNumber As Integer, ByVal Params As String) As Integer
        ' The -9999 result comes back when the policy check refuses the command, because the
        ' insert is then skipped; otherwise the result is whatever ExecuteL returns.
        sendCommand = -9999
        Try
            Dim query As String = String.Format("CALL sp_GetMobileGroupPolicy({0},{1});", argUserID, MobileID)
            ' The first column of the row returned by the procedure is read as the permission
            ' bitmask for this user and device.
            Dim policy As Integer = m_objDB.ExecuteDataRow(query)(0)
            If CanSendCommand(policy, CmdNumber) Then
                ' Each queued row starts with Status 0, an empty-string Output literal and
                ' TargetFlags 7, and Params goes through modDBHelper.CheckString with a single
                ' space as its second argument.
                sendCommand = m_objDB.ExecuteL(String.Format("INSERT INTO mobilecommands (MobileID,Command,Parameters,Status,Output,TargetFlags,UserID) Values({0},{1},{2},{3},{4},{5},{6})", MobileID, CmdNumber, modDBHelper.CheckString(Params, " "), 0, "''", 7, argUserID))
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function setStatus(ByVal argUserID As Integer, ByVal argMobileId As Integer, ByVal argStatus As Integer) As Integer
        setStatus = -9999
        Try
            ' Only the PropertyStatus column of the matching device row is changed, and the
            ' function returns the result of Execute.
            Dim query As String = String.Format("UPDATE mobiledevices SET PropertyStatus={0} WHERE MobileId={1}", argStatus, argMobileId)
            setStatus = m_objDB.Execute(query)
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Function GetLocationHistory(ByVal argMobileId As Integer, ByVal argStartPeriod As Date, ByVal argEndPeriod As Date) As System.Data.DataSet
        Dim ds As System.Data.DataSet = Nothing

        Try
            ' Both bounds are exclusive and are formatted to whole seconds, so a start of
            ' 10:00:00.7 becomes 10:00:00 and a row stamped exactly at either bound is left out;
            ' the newest rows come first.
            Dim query As String = String.Format("SELECT Longitude, Latitude, HorizontalAccuracy, LastLocationReportTime " & _
                "FROM h_mobilegeolocation WHERE MobileId={0} AND TimeEntered > '{1:yyyy-MM-dd HH:mm:ss}' AND TimeEntered < '{2:yyyy-MM-dd HH:mm:ss}' " & _
                "ORDER BY TimeEntered DESC", argMobileId, argStartPeriod, argEndPeriod)
            ds = m_objDB.ExecuteDataTable(query)
        Catch ex As Exception
            Throw ex
        End Try

        Return ds
    End Function

    Public Function GetDataHistory(ByVal argMobileId As Integer, ByVal argStartPeriod As Date, ByVal argEndPeriod As Date) As System.Data.DataSet
        Dim ds As System.Data.DataSet = Nothing

        Try
            ' This uses the same exclusive, whole-second window and newest-first order as
            ' GetLocationHistory, but reads the network and Wi-Fi in/out columns.
            Dim query As String = String.Format("SELECT NetworkDataIn, NetworkDataOut, WifiDataIn, WifiDataOut " & _
                "FROM h_mobiledata WHERE MobileId={0} AND TimeEntered > '{1:yyyy-MM-dd HH:mm:ss}' AND TimeEntered < '{2:yyyy-MM-dd HH:mm:ss}' " & _
                "ORDER BY TimeEntered DESC", argMobileId, argStartPeriod, argEndPeriod)
            ds = m_objDB.ExecuteDataTable(query)
        Catch ex As Exception
            Throw ex
        End Try

        Return ds
    End Function

    Public Function GetMobileDeviceInfo(ByVal argMobileId As Integer, ByVal argGetFull As Boolean) As System.Data.DataSet
        Dim ds As System.Data.DataSet = Nothing

        Try
            ' The LEFT JOINs keep the device row even when the client, location or info row is
            ' missing; the columns from the missing table then come back null.
            Dim query As String = "SELECT a.MobileID, d.DeviceName, b.Name as ClientName, a.ClientID,a.OsType,c.Name as LocationName, d.LastContact, d.Assetdate, d.DateAdded, d.TotalMemory, d.MemoryAvail, d.MAC, d.OSVersion, d.BuildVersion, d.ModelName, d.Model, d.ProductName, d.SerialNumber, d.IMEI, d.MEID, d.ModemFirmwareVersion, d.ICCID, d.BluetoothMAC, d.SIMOperatorName, d.SubscriberOperatorName, d.CarrierSettingsVersion, d.PhoneNumber, d.DataInWifi, d.DataOutWifi, d.DataInCell, d.DataOutCell FROM mobiledevices a LEFT JOIN clients b ON b.ClientID=a.ClientId LEFT JOIN locations c ON c.LocationID=a.LocationID LEFT JOIN mobiledeviceinfo d ON d.MobileID=a.MobileID WHERE a.MobileID = " & argMobileId
            If argGetFull Then
                ' Full mode replaces the summary query and reads only MobileDeviceInfo, so the
                ' client and location names are dropped and no row returns when the device has no
                ' info row.
                query = "SELECT * FROM MobileDeviceInfo WHERE MobileID = " & argMobileId
            End If
            ds = m_objDB.ExecuteDataTable(query)
        Catch ex As Exception
            Throw ex
        End Try

        Return ds
    End Function

    Public Function GetInstalledApps(ByVal argMobileId As Integer) As System.Data.DataSet
        Dim ds As System.Data.DataSet = Nothing

        Try
            Dim query As String = "SELECT OsType FROM MobileDevices WHERE MobileId=" & argMobileId.ToString
            Dim dsOs As DataSet = m_objDB.ExecuteDataTable(query)
            ' An unknown MobileId yields no rows, so ds stays Nothing and is returned as is.
            If Not dsOs Is Nothing AndAlso dsOs.Tables.Count > 0 AndAlso dsOs.Tables(0).Rows.Count > 0 Then
                ' OsType 1 selects the Android query and 2 the iOS query; any other value returns
                ' Nothing.
                Select Case CType(dsOs.Tables(0).Rows(0).Item(0), Integer)
                    Case 1
                        ds = GetAndroidInstalledApps(argMobileId)
                    Case 2
                        ds = GetiOSInstalledApps(argMobileId)
                End Select
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return ds
    End Function

    Private Function GetiOSInstalledApps(ByVal argMobileId As Integer) As DataSet
        Dim ds As System.Data.DataSet = Nothing
        Try
            ' The LEFT JOIN keeps installed apps that have no lookup entry, which leaves their
            ' AppName null, and the result is sorted by AppName.
            Dim query As String = String.Format("SELECT AppName,mobileiosinstalledapps.AppVersion,BundleId FROM mobileiosinstalledapps LEFT JOIN mobileiosapplookup ON mobileiosinstalledapps.appid = mobileiosapplookup.appid WHERE mobileiosinstalledapps.mobileid={0} ORDER BY AppName ASC", argMobileId)
            ds = m_objDB.ExecuteDataTable(query)
        Catch ex As Exception
            Throw ex
        End Try

        Return ds
    End Function

    Private Function GetAndroidInstalledApps(ByVal argMobileId As Integer) As DataSet
        Dim ds As System.Data.DataSet = Nothing
        Try
            ' This is the Android counterpart of the iOS query and returns ProcessName where the
            ' iOS query returns BundleId.
            Dim query As String = String.Format("SELECT AppName,mobileandroidinstalledapps.AppVersion,ProcessName FROM mobileandroidinstalledapps  LEFT JOIN mobileandroidapplookup ON mobileandroidinstalledapps.appid=mobileandroidapplookup.appid WHERE MobileId={0} ORDER BY AppName ASC", argMobileId)
            ds = m_objDB.ExecuteDataTable(query)
        Catch ex As Exception
            Throw ex
        End Try

        Return ds
    End Function

    Private Function CanSendCommand(ByVal permission As Integer, ByVal command As Integer) As Boolean
        Dim permissionRequested As Integer = -1

        ' Command numbers 301 to 318 each map to one permission bit, and several commands share a
        ' bit; 302, 303, 305, 306 and 316, for example, all need SendControlCommands.
        Select Case command
            Case 301
                permissionRequested = GroupPermissionEditConfig
            Case 302
                permissionRequested = GroupPermissionSendControlCommands
            Case 303
                permissionRequested = GroupPermissionSendControlCommands
            Case 304
                permissionRequested = GroupPermissionEditSendWipeCommand
            Case 305
                permissionRequested = GroupPermissionSendControlCommands
            Case 306
                permissionRequested = GroupPermissionSendControlCommands
            Case 307
                permissionRequested = GroupPermissionSendInventoryCommands
            Case 308, 309, 310, 311, 312, 313, 314, 315
                permissionRequested = GroupPermissionEditInformation
            Case 316
                permissionRequested = GroupPermissionSendControlCommands
            Case 317, 318
                permissionRequested = GroupPermissionEditSendWipeCommand
        End Select

        ' Any unlisted command leaves the value at -1, which has all bits set, so only a policy
        ' of -1 passes. Example: policy 12 (4 + 8) with command 302 gives 12 And 8 = 8, allowed;
        ' with 304 it gives 12 And 16 = 0, refused.
        Return (permission And permissionRequested) = permissionRequested

    End Function
End Class
