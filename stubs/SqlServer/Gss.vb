' Stand-in for SQL Server, part 4: Windows logins. The SSPI token of a LOGIN7 is accepted through
' the machine's GSSAPI (MIT Kerberos, libgssapi_krb5), with the service keys named by KRB5_KTNAME.
Imports System.Runtime.InteropServices

Public Class GssAcceptor
    Implements IDisposable

    <StructLayout(LayoutKind.Sequential)>
    Private Structure GssBuffer
        Public Length As UIntPtr
        Public Value As IntPtr
    End Structure

    Private Const GssLibrary As String = "libgssapi_krb5.so.2"
    Private Const ContinueNeeded As UInteger = 1

    <DllImport(GssLibrary)>
    Private Shared Function gss_accept_sec_context(ByRef minor As UInteger, ByRef context As IntPtr, ByVal credential As IntPtr, ByRef input As GssBuffer, ByVal bindings As IntPtr, ByRef sourceName As IntPtr, ByVal mech As IntPtr, ByRef output As GssBuffer, ByRef flags As UInteger, ByRef lifetime As UInteger, ByVal delegated As IntPtr) As UInteger
    End Function
    <DllImport(GssLibrary)>
    Private Shared Function gss_display_name(ByRef minor As UInteger, ByVal name As IntPtr, ByRef output As GssBuffer, ByVal nameType As IntPtr) As UInteger
    End Function
    <DllImport(GssLibrary)>
    Private Shared Function gss_release_buffer(ByRef minor As UInteger, ByRef buffer As GssBuffer) As UInteger
    End Function
    <DllImport(GssLibrary)>
    Private Shared Function gss_release_name(ByRef minor As UInteger, ByRef name As IntPtr) As UInteger
    End Function
    <DllImport(GssLibrary)>
    Private Shared Function gss_delete_sec_context(ByRef minor As UInteger, ByRef context As IntPtr, ByVal output As IntPtr) As UInteger
    End Function

    Private context As IntPtr = IntPtr.Zero
    ''' <summary>The client's principal once the context is complete.</summary>
    Public User As String
    Public Complete As Boolean

    ''' <summary>Takes one client token; returns the token to send back (may be empty).</summary>
    Public Function Accept(ByVal token As Byte()) As Byte()
        Dim minor As UInteger, flags As UInteger, lifetime As UInteger
        Dim source As IntPtr = IntPtr.Zero
        Dim output As New GssBuffer
        Dim input As New GssBuffer With {.Length = New UIntPtr(CUInt(token.Length)), .Value = Marshal.AllocHGlobal(token.Length)}
        Try
            Marshal.Copy(token, 0, input.Value, token.Length)
            Dim major = gss_accept_sec_context(minor, context, IntPtr.Zero, input, IntPtr.Zero, source, IntPtr.Zero, output, flags, lifetime, IntPtr.Zero)
            If major <> 0 AndAlso major <> ContinueNeeded Then Throw New UnauthorizedAccessException("GSSAPI refused the token (major " & Hex(major) & ", minor " & Hex(minor) & ")")
            Complete = major = 0
            Dim reply(CInt(output.Length.ToUInt32()) - 1) As Byte
            If reply.Length > 0 Then Marshal.Copy(output.Value, reply, 0, reply.Length)
            gss_release_buffer(minor, output)
            If Complete Then
                Dim name As New GssBuffer
                gss_display_name(minor, source, name, IntPtr.Zero)
                User = Marshal.PtrToStringAnsi(name.Value, CInt(name.Length.ToUInt32()))
                gss_release_buffer(minor, name)
                gss_release_name(minor, source)
            End If
            Return reply
        Finally
            Marshal.FreeHGlobal(input.Value)
        End Try
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim minor As UInteger
        If context <> IntPtr.Zero Then gss_delete_sec_context(minor, context, IntPtr.Zero)
    End Sub
End Class
