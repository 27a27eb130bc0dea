Imports System.Collections.Generic
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Collections

''' <summary>
''' Wraps the IP Helper TCP table calls for IPv4 connections: it lists them as strings and
''' closes them by setting their state to Delete_TCB.
''' </summary>
Public Class Disconnecter

    ''' <summary>
    ''' bOrder False leaves the rows in the order the system returns them.
    ''' </summary>
    <DllImport("iphlpapi.dll", EntryPoint:="GetTcpTable")>
    Private Shared Function GetTcpTable(ByVal pTcpTable As IntPtr, ByRef pdwSize As Integer, ByVal bOrder As Boolean) As Integer
    End Function

    <DllImport("iphlpapi.dll", EntryPoint:="SetTcpEntry")>
    Private Shared Function SetTcpEntry(ByVal pTcprow As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Ports are stored in network byte order in the low 16 bits. For example, port 80 is
    ''' stored as 0x5000 (20480), and ntohs turns that back into 80.
    ''' </summary>
    <DllImport("wsock32.dll", EntryPoint:="ntohs")>
    Private Shared Function ntohs(ByVal netshort As Integer) As Integer
    End Function

    <DllImport("wsock32.dll", EntryPoint:="htons")>
    Private Shared Function htons(ByVal netshort As Integer) As Integer
    End Function

    ''' <summary>
    ''' The different connection states
    ''' </summary>
    Public Enum State
        ''' <summary>
        ''' All states
        ''' </summary>
        All = 0
        ''' <summary>
        ''' Closed
        ''' </summary>
        Closed
        ''' <summary>
        ''' Listening
        ''' </summary>
        Listen
        ''' <summary>
        ''' SYN has been sent
        ''' </summary>
        Syn_Sent
        ''' <summary>
        ''' SYN has been received
        ''' </summary>
        Syn_Rcvd
        ''' <summary>
        ''' Established
        ''' </summary>
        Established
        ''' <summary>
        ''' Finished, waiting 1
        ''' </summary>
        Fin_Wait1
        ''' <summary>
        ''' Finished, waiting 2
        ''' </summary>
        Fin_Wait2
        ''' <summary>
        ''' Close is waiting
        ''' </summary>
        Close_Wait
        ''' <summary>
        ''' Closing
        ''' </summary>
        Closing
        ''' <summary>
        ''' Last acknowlegement
        ''' </summary>
        Last_Ack
        ''' <summary>
        ''' Time is waiting
        ''' </summary>
        Time_Wait
        ''' <summary>
        ''' Deleting TCB
        ''' </summary>
        Delete_TCB
    End Enum


    ''' <summary>
    ''' Five 4-byte fields in this order match the native row layout of 20 bytes. Reordering
    ''' them breaks both PtrToStructure and SetTcpEntry. Closed (1) through Delete_TCB (12)
    ''' follow the native state numbering, so dwState compares directly with State; All (0) is
    ''' only a filter.
    ''' </summary>
    Private Structure MIB_TCPROW
        Public dwState As Integer
        Public dwLocalAddr As Integer
        Public dwLocalPort As Integer
        Public dwRemoteAddr As Integer
        Public dwRemotePort As Integer
    End Structure

    ''' <summary>
    ''' This structure is used to hold the start and end IP for the quick range checking
    ''' </summary>
    Public Structure IPrange
        ''' <summary>
        ''' Dotted IPv4 strings as parsed by IsInRange. If start is above end, no address
        ''' matches.
        ''' </summary>
        Public startRange As String
        Public endRange As String
    End Structure

    ''' <summary>
    ''' Closes all connections to the remote IP
    ''' </summary>
    ''' <param name="IP">The remote IPv4 address</param>
    Public Shared Sub CloseRemoteIP(ByVal IP As String)
        Dim rows As MIB_TCPROW() = GetTcpTable()
        For i As Integer = 0 To rows.Length - 1
            ' The IP is parsed once per row, so an invalid IP throws only when the table has
            ' at least one row.
            If rows(i).dwRemoteAddr = IPStringToInt(IP) Then
                rows(i).dwState = State.Delete_TCB
                ' The return value is ignored, so rows that cannot be closed are skipped
                ' without notice.
                SetTcpEntry(GetPtrToNewObject(rows(i)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Closes all connections from the local IP
    ''' </summary>
    ''' <param name="IP">The local IPv4 address</param>
    Public Shared Sub CloseLocalIP(ByVal IP As String)
        Dim rows As MIB_TCPROW() = GetTcpTable()
        For i As Integer = 0 To rows.Length - 1
            If rows(i).dwLocalAddr = IPStringToInt(IP) Then
                rows(i).dwState = State.Delete_TCB
                SetTcpEntry(GetPtrToNewObject(rows(i)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Closes all connections to the remote port
    ''' </summary>
    ''' <param name="port">The remote port</param>
    Public Shared Sub CloseRemotePort(ByVal port As Integer)
        Dim rows As MIB_TCPROW() = GetTcpTable()
        For i As Integer = 0 To rows.Length - 1
            ' The comparison is in host byte order after ntohs.
            If port = ntohs(rows(i).dwRemotePort) Then
                rows(i).dwState = State.Delete_TCB
                SetTcpEntry(GetPtrToNewObject(rows(i)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Closes all connections from the local port
    ''' </summary>
    ''' <param name="port">The local port</param>
    Public Shared Sub CloseLocalPort(ByVal port As Integer)
        Dim rows As MIB_TCPROW() = GetTcpTable()
        For i As Integer = 0 To rows.Length - 1
            If port = ntohs(rows(i).dwLocalPort) Then
                rows(i).dwState = State.Delete_TCB
                SetTcpEntry(GetPtrToNewObject(rows(i)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Closes a connection described by a string as returned by Connections
    ''' </summary>
    ''' <param name="connectionstring">The connection string</param>
    Public Shared Sub CloseConnection(ByVal connectionstring As String)
        Try
            Dim parts As String() = connectionstring.Split("-"c)
            If parts.Length <> 4 Then
                Throw New Exception("Invalid connectionstring - use the one provided by Connections.")
            End If

            Dim localParts As String() = parts(0).Split(":"c)
            Dim remoteParts As String() = parts(1).Split(":"c)
            Dim localAddrParts As String() = localParts(0).Split("."c)
            Dim remoteAddrParts As String() = remoteParts(0).Split("."c)

            Dim row As MIB_TCPROW = New MIB_TCPROW()
            row.dwState = State.Delete_TCB
            ' The bytes stay in dotted order, so BitConverter yields the same int that the
            ' table stores for that address.
            Dim bLocAddr As Byte() = New Byte() {Byte.Parse(localAddrParts(0)), Byte.Parse(localAddrParts(1)), Byte.Parse(localAddrParts(2)), Byte.Parse(localAddrParts(3))}
            Dim bRemAddr As Byte() = New Byte() {Byte.Parse(remoteAddrParts(0)), Byte.Parse(remoteAddrParts(1)), Byte.Parse(remoteAddrParts(2)), Byte.Parse(remoteAddrParts(3))}
            row.dwLocalAddr = BitConverter.ToInt32(bLocAddr, 0)
            row.dwRemoteAddr = BitConverter.ToInt32(bRemAddr, 0)
            ' htons puts the port in the network order the table uses.
            row.dwLocalPort = htons(Integer.Parse(localParts(1)))
            row.dwRemotePort = htons(Integer.Parse(remoteParts(1)))

            Dim ret As Integer = SetTcpEntry(GetPtrToNewObject(row))

            If ret = -1 Then
                Throw New Exception("Unsuccessful")
            End If
            If ret = 65 Then
                Throw New Exception("User has no sufficient privilege to execute this API successfully")
            End If
            If ret = 87 Then
                Throw New Exception("Specified port is not in state to be closed down")
            End If
            If ret <> 0 Then
                Throw New Exception("Unknown error (" & ret & ")")
            End If
        Catch ex As Exception
            ' Every failure, including parse errors, is rethrown as a plain Exception carrying
            ' the input string and the original type and message. The original is not attached
            ' as InnerException.
            Throw New Exception("CloseConnection failed (" & connectionstring & ")! [" & ex.GetType().ToString() & "," & ex.Message & "]")
        End Try
    End Sub

    ''' <summary>
    ''' Gets all current connections
    ''' </summary>
    ''' <returns>A string array describing the connections</returns>
    Public Shared Function Connections() As String()
        Return Connections(State.All)
    End Function

    ''' <summary>
    ''' Gets the current connections in the given state
    ''' </summary>
    ''' <param name="filterState">The state to filter on</param>
    ''' <returns>A string array describing the connections</returns>
    Public Shared Function Connections(ByVal filterState As State) As String()
        Dim rows As MIB_TCPROW() = GetTcpTable()

        Dim list As New ArrayList()

        For Each row As MIB_TCPROW In rows
            If filterState = State.All OrElse filterState = row.dwState Then
                Dim localAddress As String = IPIntToString(row.dwLocalAddr) & ":" & ntohs(row.dwLocalPort)
                Dim remoteAddress As String = IPIntToString(row.dwRemoteAddr) & ":" & ntohs(row.dwRemotePort)
                ' The last two fields are the state name and its number, e.g. "Established-5";
                ' CloseConnection requires exactly these four '-' parts.
                list.Add(localAddress & "-" & remoteAddress & "-" & CType(row.dwState, State).ToString() & "-" & row.dwState)
            End If
        Next

        Return DirectCast(list.ToArray(GetType(String)), String())
    End Function

    ''' <summary>
    ''' Closes the first connection to a blacklisted IP or IP range
    ''' </summary>
    ''' <param name="blacklistedIPaddress">The blacklisted IP addresses</param>
    ''' <param name="blacklistedIPrange">The blacklisted IP ranges</param>
    ''' <returns>The closed remote IP, or an empty string</returns>
    Public Shared Function CheckAndClose(ByVal blacklistedIPaddress As ArrayList, ByVal blacklistedIPrange As ArrayList) As String
        ' At most one address is closed per call, though CloseRemoteIP closes every row to
        ' that address.
        Dim rows As MIB_TCPROW() = GetTcpTable()

        Dim remoteIP As String
        For Each row As MIB_TCPROW In rows
            remoteIP = IPIntToString(row.dwRemoteAddr)
            ' Contains compares strings exactly, so entries must match IPIntToString output,
            ' with no leading zeros or spaces.
            If blacklistedIPaddress.Contains(remoteIP) Then
                CloseRemoteIP(remoteIP)
                Return remoteIP
            End If

            ' Every element must be an IPrange, or the For Each cast throws
            ' InvalidCastException.
            For Each range As IPrange In blacklistedIPrange
                If IsInRange(range.startRange, range.endRange, IPIntToString(row.dwRemoteAddr)) Then
                    CloseRemoteIP(remoteIP)
                    Return remoteIP
                End If
            Next
        Next

        Return ""
    End Function

    ''' <summary>
    ''' Gets the current connection table
    ''' </summary>
    ''' <returns>A array that contains the current connections</returns>
    Private Shared Function GetTcpTable() As MIB_TCPROW()

        Dim tcpTablePtr As IntPtr = IntPtr.Zero
        Dim tablePtrAllocated As Boolean = False

        Try
            Dim tcpTableLength As Integer = 0

            ' With a null buffer, this call only writes the needed size into tcpTableLength.
            GetTcpTable(IntPtr.Zero, tcpTableLength, False)

            tcpTablePtr = Marshal.AllocCoTaskMem(tcpTableLength)
            tablePtrAllocated = True

            ' A connection opened since the first call makes the buffer too small (122): the call
            ' then writes the new size, and the buffer grows to it.
            Dim ret As Integer = GetTcpTable(tcpTablePtr, tcpTableLength, False)
            While ret = 122
                tcpTablePtr = Marshal.ReAllocCoTaskMem(tcpTablePtr, tcpTableLength)
                ret = GetTcpTable(tcpTablePtr, tcpTableLength, False)
            End While
            If ret <> 0 Then
                Throw New Exception("GetTcpTable failed (" & ret & ")")
            End If

            ' The buffer starts with a 4-byte entry count, followed by the rows back to back.
            Dim numEntries As Integer = Marshal.ReadInt32(tcpTablePtr)

            Dim tcpRowPtr As IntPtr = tcpTablePtr
            tcpRowPtr += 4

            ' A count of 0 gives an empty array.
            Dim tcpTable As MIB_TCPROW() = New MIB_TCPROW(numEntries - 1) {}
            Dim mibSize As Integer = Marshal.SizeOf(GetType(MIB_TCPROW))

            For i As Integer = 0 To numEntries - 1
                tcpTable(i) = CType(Marshal.PtrToStructure(tcpRowPtr, GetType(MIB_TCPROW)), MIB_TCPROW)
                tcpRowPtr += mibSize
            Next

            Return tcpTable

        Catch ex As Exception
            ' Any failure returns an empty table, so the callers find no connection.
            Return New MIB_TCPROW() {}
        Finally
            ' The rows were copied into managed structs above, so the returned array does not
            ' refer to this buffer after it is freed.
            If tablePtrAllocated Then
                Marshal.FreeCoTaskMem(tcpTablePtr)
            End If


        End Try
    End Function

    ''' <summary>
    ''' Creates a new pointer with a new object inside of it
    ''' </summary>
    ''' <param name="obj">The object to insert</param>
    ''' <returns>A pointer to the initialized space</returns>
    Private Shared Function GetPtrToNewObject(ByVal obj As Object) As IntPtr
        ' SetTcpEntry takes a pointer, so the row is copied into unmanaged memory.
        Dim ret As IntPtr = Marshal.AllocCoTaskMem(Marshal.SizeOf(obj))
        Marshal.StructureToPtr(obj, ret, False)
        Return ret
    End Function

    ''' <summary>
    ''' Converts a standard (xxx.xxx.xxx.xxx) IPv4 address to a int
    ''' </summary>
    ''' <param name="IP">The IPv4 address</param>
    ''' <returns>A int with the value of an IPv4 address</returns>
    Private Shared Function IPStringToInt(ByVal IP As String) As Integer
        'If the string does not contain a '.', it is not a proper IPv4 address
        If IP.IndexOf(".") < 0 Then
            Throw New Exception("Invalid IP address")
        End If

        Dim numbers As String() = IP.Split("."c)

        If numbers.Length <> 4 Then
            Throw New Exception("Invalid IP address")
        End If

        ' Byte.Parse throws for non-numeric parts or values outside 0 to 255, e.g. "256".
        Dim data As Byte() = New Byte() {Byte.Parse(numbers(0)), Byte.Parse(numbers(1)), Byte.Parse(numbers(2)), Byte.Parse(numbers(3))}

        Return BitConverter.ToInt32(data, 0)
    End Function

    ''' <summary>
    ''' Converts a INT IP to its string representation
    ''' </summary>
    ''' <param name="IP">The IP to convert</param>
    ''' <returns>A string representing an IPv4 address.</returns>
    Private Shared Function IPIntToString(ByVal IP As Integer) As String
        Dim data As Byte() = BitConverter.GetBytes(IP)

        Return data(0) & "." & data(1) & "." & data(2) & "." & data(3)
    End Function

    ''' <summary>
    ''' From a start - end IP, this method will return all the possibly IP in this range.
    ''' </summary>
    ''' <param name="start">The starting IP address</param>
    ''' <param name="finish">The ending IP address</param>
    ''' <returns>A ArrayList with all possible IP</returns>
    Public Shared Function LoopAddressRange(ByVal start As String, ByVal finish As String) As ArrayList
        Dim rtnValue As ArrayList = New ArrayList()

        Dim strIP_Start As String() = start.Split("."c)
        Dim strIP_Stop As String() = finish.Split("."c)

        If strIP_Start(2) = "1" AndAlso strIP_Stop(2) = "1" AndAlso strIP_Start(3) = "1" AndAlso strIP_Stop(3) = "1" Then
            strIP_Stop(2) = "254"
            strIP_Stop(3) = "254"
        End If

        ' An octet starts at the start's own only while the octets before it are the start's, and
        ' stops at the end's own only while those before it are the end's; else it runs 0 to 255,
        ' so a range that crosses an octet lists every address in between.
        Dim first As Integer() = Array.ConvertAll(strIP_Start, Function(x) Integer.Parse(x))
        Dim last As Integer() = Array.ConvertAll(strIP_Stop, Function(x) Integer.Parse(x))
        For a As Integer = first(0) To last(0)
            For b As Integer = If(a = first(0), first(1), 0) To If(a = last(0), last(1), 255)
                For c As Integer = If(a = first(0) AndAlso b = first(1), first(2), 0) To If(a = last(0) AndAlso b = last(1), last(2), 255)
                    For d As Integer = If(a = first(0) AndAlso b = first(1) AndAlso c = first(2), first(3), 0) To If(a = last(0) AndAlso b = last(1) AndAlso c = last(2), last(3), 255)
                        rtnValue.Add(String.Format("{0}.{1}.{2}.{3}", a, b, c, d))
                    Next
                Next
            Next
        Next

        Return rtnValue
    End Function

    ''' <summary>
    ''' Get's the hostname from the IP Address
    ''' </summary>
    ''' <param name="IP">String containing the IP</param>
    ''' <returns>DNS hostname of the IP</returns>
    Public Shared Function GetHostNameFromIP(ByRef IP As String) As String
        ' This is a reverse DNS lookup. It blocks until it answers, and it throws when no
        ' entry is found.
        Return Dns.GetHostEntry(IPAddress.Parse(IP)).HostName
    End Function

    ''' <summary>
    ''' Checks to see if the myIP is within the startIP and endIP range
    ''' </summary>
    ''' <param name="startIP"></param>
    ''' <param name="endIP"></param>
    ''' <param name="myIP"></param>
    ''' <returns>Boolean is true if myIP is in range between startIp and endIP</returns>
    Public Shared Function IsInRange(ByVal startIP As String, ByVal endIP As String, ByVal myIP As String) As Boolean
        Dim startBytes As Byte() = IPAddress.Parse(startIP).GetAddressBytes()
        Dim endBytes As Byte() = IPAddress.Parse(endIP).GetAddressBytes()
        Dim myBytes As Byte() = IPAddress.Parse(myIP).GetAddressBytes()

        Array.Reverse(startBytes)
        Array.Reverse(endBytes)
        Array.Reverse(myBytes)

        Dim iStart As UInteger = BitConverter.ToUInt32(startBytes, 0)
        Dim iEnd As UInteger = BitConverter.ToUInt32(endBytes, 0)
        Dim iMy As UInteger = BitConverter.ToUInt32(myBytes, 0)

        ' Both bounds are inclusive.
        If iMy >= iStart AndAlso iMy <= iEnd Then
            Return True
        End If

        Return False
    End Function

End Class
