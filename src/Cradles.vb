' Keeps a typed list of BaseCradle objects and lets callers find a cradle or its attached device
' by comm port, cradle serial number, device serial number, device port name or device ID. Each
' lookup scans the list in order and returns the first match. It returns Nothing when nothing
' matches or when the scan throws, because the exception is caught and dropped. Adding a cradle
' sets its Confirm flag. Removal can drop a cradle by index, detach matching devices by ID while
' keeping their cradles, or shut down and remove cradles on a given port.
Option Explicit On 

Public Class Cradles
    Inherits CollectionBase

    Public Sub Add(ByVal Cradle As BaseCradle)
        List.Add(Cradle)
        ' Confirm is set only after the cradle is already in the list.
        Cradle.Confirm = True

    End Sub

    Public Sub Remove(ByVal idx As Integer)
        ' Check to make sure index is within bounds.
        If (idx > Count - 1) Or (idx < 0) Then
            ' An out-of-range index is ignored rather than raising: with Count 3, idx 3 or -1
            ' returns with the list unchanged.
            Return
        End If

        List.RemoveAt(idx)
    End Sub

    Default Public ReadOnly Property Item(ByVal idx As Integer) As BaseCradle
        Get
            ' Unlike Remove, there is no bounds check here, so an out-of-range index throws from
            ' the underlying list.
            Return CType(List(idx), BaseCradle)
        End Get
    End Property

    Public ReadOnly Property CradleByPort(ByVal port As String) As BaseCradle
        Get
            Try
                Dim item As BaseCradle


                For Each item In List
                    If item.CommPort = port Then
                        Return item
                    End If
                Next

            Catch x As Exception

            End Try
            ' Callers get Nothing both when no cradle matches and when the scan threw, so the two
            ' cases look the same.
            Return Nothing

        End Get
    End Property

    Public ReadOnly Property CradleBySerialNo(ByVal serialNo As String) As BaseCradle
        Get
            Try
                Dim item As BaseCradle


                For Each item In List
                    ' The serial number is read through SerialNumber.Read for each cradle in turn
                    ' until one matches.
                    If item.SerialNumber.Read = serialNo Then
                        Return item
                    End If
                Next

            Catch x As Exception

            End Try
            Return Nothing

        End Get
    End Property


    Public ReadOnly Property DeviceBySerialNo(ByVal serialNo As String) As BaseDevice
        Get
            Try
                Dim item As BaseCradle


                For Each item In List
                    ' Cradles with no attached device are skipped, so the device's serial number
                    ' is only read when a device exists.
                    If Not item.Device Is Nothing Then
                        If item.Device.SerialNo = serialNo Then
                            Return item.Device
                        End If
                    End If
                Next

            Catch x As Exception

            End Try
            Return Nothing

        End Get
    End Property

    Public ReadOnly Property cradleByDeviceSerialNo(ByVal serialNo As String) As BaseCradle
        Get
            Try
                Dim item As BaseCradle


                For Each item In List
                    If Not item.Device Is Nothing Then
                        If item.Device.SerialNo = serialNo Then
                            Return item
                        End If
                    End If

                Next

            Catch x As Exception

            End Try
            Return Nothing

        End Get
    End Property

    Public ReadOnly Property DeviceByPort(ByVal port As String) As BaseDevice
        Get
            Try
                Dim item As BaseCradle


                For Each item In List
                    If Not item.Device Is Nothing Then
                        If item.Device.PortName = port Then
                            Return item.Device
                        End If

                    End If

                Next


            Catch x As Exception

            End Try
            Return Nothing

        End Get
    End Property
    Public ReadOnly Property DeviceByID(ByVal id As String) As BaseDevice
        Get
            Try
                Dim item As BaseCradle


                For Each item In List
                    If Not item.Device Is Nothing Then
                        If item.Device.ID = id Then
                            Return item.Device
                        End If

                    End If

                Next


            Catch x As Exception

            End Try
            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Every matching cradle has its Device cleared, not just the first. The cradle itself stays in
    ''' the list, and the device's Cradle property is not touched here.
    ''' </summary>
    Public Sub RemoveDeviceByID(ByVal id As Integer)
        Try
            Dim item As BaseCradle


            For Each item In List
                If Not item.Device Is Nothing Then
                    If item.Device.ID = id Then
                        item.Device = Nothing
                    End If

                End If

            Next


        Catch x As Exception

        End Try

    End Sub
    
    Public Sub RemoveByPort(ByVal port As String)
        Try
            Dim icradle As BaseCradle
            Dim idxC As Integer

            For idxC = 0 To List.Count - 1
                icradle = DirectCast(List(idxC), BaseCradle)
                If icradle.CommPort = port Then

                    ' The serial link is closed first. Then the device's link back to the cradle
                    ' is cleared, and then the cradle's link to the device, so the two no longer
                    ' refer to each other.
                    If Not icradle.Device Is Nothing Then
                        icradle.SerialClose()
                        icradle.Device.Cradle = Nothing
                        icradle.Device = Nothing
                    End If
                    ' The cradle is disposed whether or not it had a device, and only after that
                    ' is it taken out of the list.
                    icradle.Dispose(True)
                    List.RemoveAt(idxC)

                End If
            Next


        Catch x As Exception

        End Try

    End Sub
End Class
