Imports Mono.Unix.Native
Imports Applications.namespace1

''' <summary>
''' The drive binding, through the Scripting.FileSystemObject stand-in in stubs/ and
''' SqlConnectDatabase on the SQL Server stand-in. The check stays as written.
''' </summary>
Public Class DriveBindingTests
    Private ReadOnly db As SqlConnectDatabase = OpenDatabase()

    <Fact>
    Public Sub SerialIsTheFileSystemIdOfTheProgramsDrive()
        Dim fs As Statvfs
        Assert.Equal(0, Syscall.statvfs(AppDomain.CurrentDomain.BaseDirectory, fs))
        ' On a little-endian machine this takes the low four bytes of the file system id as a
        ' signed Int32. Hex of the widened Long keeps the sign, so an id whose low half has its
        ' top bit set gives sixteen hex digits rather than eight.
        Dim expected = Hex(CLng(BitConverter.ToInt32(BitConverter.GetBytes(fs.f_fsid), 0)))
        Assert.Equal(expected, db.GetDriveSerialNumber())
        ' A second call must return the same text as the first.
        Assert.Equal(expected, db.GetDriveSerialNumber())
        ' A SqlConnect opened on a different new database must report the same serial, because the
        ' value depends on the drive and not on the connection.
        Assert.Equal(expected, New SqlConnect(Server, NewDatabaseName(), "tester", "secret").GetDriveSerialNumber())
    End Sub

    <Fact>
    Public Sub FirstCallRecordsThisDriveAndLaterCallsAcceptIt()
        Assert.True(db.HDDNO())
        ' On a fresh database, the first call stores this drive's serial as the value of Hdd_No.
        Assert.Equal(db.GetDriveSerialNumber(), db.SqlScalarQuery("select hddno from Hdd_No"))
        Assert.True(db.HDDNO())
    End Sub

    <Fact>
    Public Sub AnotherRecordedDriveIsRefused()
        db.SqlNonQuery("insert into Hdd_No(hddno) values ('1234ABCD')")
        ' Starts as True, so the check below shows that HDDNO really returned False rather than
        ' the Boolean default.
        Dim result As Boolean = True
        Assert.Equal({"You are Not Valid User.."}, Messages(Sub() result = db.HDDNO()))
        Assert.False(result)
    End Sub
End Class
