' Relays native stream buffers over UDP: open connects, registers cb for a device and stream and
' starts callbacks; cb copies each buffer into data and sends it while m_open holds; close stops
' both using the ids saved by open.
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Public Class UDPmodule

 Public m_open As Boolean

 Public udpClient As New UdpClient
 ''' <summary>
 ''' Kept in a field so the delegate stays reachable while native code holds its pointer.
 ''' </summary>
 Dim m_handler As New mid2253.Callback(AddressOf cb)

 Public bufsize As Int32 = 1024

 ''' <summary>
 ''' Bound 1024 means 1025 bytes; a 1500-byte callback regrows it to 1501 and sets bufsize to 1500.
 ''' </summary>
 Public data(bufsize) As Byte

 Public m_devid As Int32

 Public m_strmidx As Int32

 Public Function cb(ByVal merged As IntPtr, ByVal size As Int32, ByVal devid As Int32, ByVal strmidx As Int32) As Int32

  If (size > bufsize) Then
   data = Nothing
   GC.Collect()
   GC.WaitForPendingFinalizers()
   ReDim data(size)
   bufsize = size
   Debug.WriteLine(data.Length)
  End If


  Marshal.Copy(merged, data, 0, size)


  If (m_open = True) Then

   udpClient.Send(data, size)

  End If

  GC.KeepAlive(udpClient)
  GC.KeepAlive(m_handler)

  Return 0

 End Function

 Public Function open(ByVal dest As String, ByVal port As Int32, ByVal devid As Int32, ByVal strmidx As Int32) As Int32

  If udpClient.Client Is Nothing Then udpClient = New UdpClient
  udpClient.Connect(dest, port)
  m_open = True

  mid2253.S2253_RegisterCallback(m_handler, devid, strmidx)
  GC.KeepAlive(m_handler)
  GC.KeepAlive(udpClient)

  Dim r As Int32 = mid2253.S2253_StartCallback(devid, strmidx)
  m_devid = devid
  m_strmidx = strmidx

  Return r

 End Function

 Public Sub close()

  m_open = False

  mid2253.S2253_StopStream(m_devid, m_strmidx)
  udpClient.Close()
 End Sub


End Class
