Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Builds license strings by hashing inputs together with adminKey_ through MD5, plus a short
''' device ID taken from processor and disk identifiers.
''' </summary>
Public Class AstroLicense
    Private adminKey_ As String

    Public Sub New()
        adminKey_ = "ADMIN_KEY_PLACEHOLDER"
    End Sub

    ''' <summary>
    ''' The base class returns False, so no instance passes validation unless a subclass overrides
    ''' this.
    ''' </summary>
    Public Overridable Function IsValid() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Each identifier is MD5-hashed on its own, and the first four digest bytes are read as a
    ''' UInt32 before encoding. The result is two four-character pieces joined by a hyphen. Encode
    ''' must return at least four characters, or Substring throws.
    ''' </summary>
    Public Shared ReadOnly Property DeviceID As String
        Get
            Dim processorId As String = String.Empty
            Dim diskId As String = String.Empty
            processorId = AstroUtil.GetProcessorId()
            diskId = AstroUtil.GetHardDiskId()
            Dim processorBytes As Byte() = Encoding.UTF8.GetBytes(processorId)
            Dim diskBytes As Byte() = Encoding.UTF8.GetBytes(diskId)
            ' One provider serves both hashes, because ComputeHash starts a fresh digest on each
            ' call.
            Dim md5 As New MD5CryptoServiceProvider()
            Dim processorHash As Byte() = md5.ComputeHash(processorBytes)
            Dim diskHash As Byte() = md5.ComputeHash(diskBytes)
            processorId = AstroUtil.Encode(BitConverter.ToUInt32(processorHash, 0))
            diskId = AstroUtil.Encode(BitConverter.ToUInt32(diskHash, 0))
            Return String.Format("{0}-{1}", processorId.Substring(0, 4), diskId.Substring(0, 4))
        End Get
    End Property

    Public Function GenerateSerialKey(ByVal DeviceID As String, ByVal ProductType As String) As String
        ' adminKey_ is appended before Reverse and again after ProductType, so the key enters the
        ' hashed text twice.
        DeviceID = AstroUtil.Reverse(DeviceID & adminKey_)
        Dim source As String = Convert.ToString(Convert.ToString(DeviceID & ProductType) & adminKey_)
        Dim sourceBytes As Byte() = Encoding.UTF8.GetBytes(source)
        Dim md5 As New MD5CryptoServiceProvider()
        Dim hash As Byte() = md5.ComputeHash(sourceBytes)
        ' The 16-byte digest is split into four UInt32 values at offsets 0, 4, 8 and 12, one for
        ' each key group.
        Dim part1 As String = AstroUtil.Encode(BitConverter.ToUInt32(hash, 0))
        Dim part2 As String = AstroUtil.Encode(BitConverter.ToUInt32(hash, 4))
        Dim part3 As String = AstroUtil.Encode(BitConverter.ToUInt32(hash, 8))
        Dim part4 As String = AstroUtil.Encode(BitConverter.ToUInt32(hash, 12))
        ' The second group is ProductType plus characters 1–3 of its encoding. A one-character
        ' ProductType keeps every group at four characters.
        Return String.Format("{0}-{1}-{2}-{3}", part1.Substring(0, 4), ProductType & part2.Substring(1, 3), part3.Substring(0, 4), part4.Substring(0, 4))
    End Function

    ''' <summary>
    ''' Uses the same hashing and layout as GenerateSerialKey, but without Reverse and with
    ''' serializationKey in place of the device ID. A given serial key and product type therefore
    ''' always give the same activation key.
    ''' </summary>
    Protected Friend Function GenerateActivationKey(ByVal serializationKey As String, ByVal ProductType As String) As String
        Dim source As String = Convert.ToString(Convert.ToString(serializationKey & ProductType) & adminKey_)
        Dim sourceBytes As Byte() = Encoding.UTF8.GetBytes(source)
        Dim md5 As New MD5CryptoServiceProvider()
        Dim hash As Byte() = md5.ComputeHash(sourceBytes)
        Dim part1 As String = AstroUtil.Encode(BitConverter.ToUInt32(hash, 0))
        Dim part2 As String = AstroUtil.Encode(BitConverter.ToUInt32(hash, 4))
        Dim part3 As String = AstroUtil.Encode(BitConverter.ToUInt32(hash, 8))
        Dim part4 As String = AstroUtil.Encode(BitConverter.ToUInt32(hash, 12))
        Return String.Format("{0}-{1}-{2}-{3}", part1.Substring(0, 4), ProductType & part2.Substring(1, 3), part3.Substring(0, 4), part4.Substring(0, 4))
    End Function
End Class
