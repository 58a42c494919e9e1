Imports System.Reflection
Imports iSafeView

''' <summary>
''' Support for the rule tests: a card written by the stand-in in a fresh folder, an application
''' folder with ApTemp/ and SdTemp/, the program's globals pointed at both, byte patching with the
''' sums sealed again, and calls of private members.
''' </summary>
Friend NotInheritable Class RuleCard
    Implements IDisposable

    Public ReadOnly Root As String
    Public ReadOnly App As String

    Public Sub New(Optional opt As SdCard.CardOptions = Nothing)
        Dim id As String = Guid.NewGuid().ToString("N")
        Root = "/dev/shm/rules-card-" & id & "/"
        App = "/dev/shm/rules-app-" & id & "/"
        SdCard.Card.Write(Root, If(opt, New SdCard.CardOptions))
        Directory.CreateDirectory(App & "ApTemp")
        Directory.CreateDirectory(App & "SdTemp")
        mdlAvi.Sys = New mdlAvi.SystemData With {.strRootDir = Root, .strAppDir = App}
        mdlAvi.intSystemFileNo = 0
    End Sub

    ''' <summary>Path of recording file n: folder n \ 100, name n Mod 100.</summary>
    Public Function Rec(n As Integer) As String
        Return Root & (n \ 100) & "/" & (n Mod 100) & ".dat"
    End Function

    Public Function Read(name As String) As Byte()
        Return File.ReadAllBytes(Root & name)
    End Function

    Public Sub Write(name As String, data As Byte())
        File.WriteAllBytes(Root & name, data)
    End Sub

    ''' <summary>Reads a card file (a name in the card or a full path), changes it, writes it back.</summary>
    Public Sub Patch(name As String, change As Action(Of Byte()))
        Dim p As String = If(name.StartsWith("/"), name, Root & name)
        Dim b As Byte() = File.ReadAllBytes(p)
        change(b)
        File.WriteAllBytes(p, b)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each d As String In {Root, App}
            If Directory.Exists(d) Then Directory.Delete(d, True)
        Next
    End Sub

    ''' <summary>The idx1 entries of a recording file (or of an AVI: pass its bytes): {offset from
    ''' the 'movi' fourcc at 508, size} each; movi size at 84 in a recording, at 504 in an AVI.</summary>
    Public Shared Function Index(b As Byte(), moviSizeAt As Integer) As Integer()()
        Dim idx As Integer = 508 + BitConverter.ToInt32(b, moviSizeAt)
        Assert.Equal("idx1", Text.Encoding.ASCII.GetString(b, idx, 4))
        Dim n As Integer = BitConverter.ToInt32(b, idx + 4) \ 16
        Return Enumerable.Range(0, n).Select(Function(i) New Integer() {BitConverter.ToInt32(b, idx + 16 + 16 * i),
                                                                        BitConverter.ToInt32(b, idx + 20 + 16 * i)}).ToArray()
    End Function

    ''' <summary>The JPEG of the chunk at offset (from 'movi').</summary>
    Public Shared Function Jpeg(b As Byte(), offset As Integer) As Byte()
        Dim size As Integer = BitConverter.ToInt32(b, 508 + offset + 4)
        Return b.Skip(508 + offset + 8).Take(size).ToArray()
    End Function

    ' ---- bytes

    Public Shared Sub PutU32(b As Byte(), at As Integer, v As UInteger)
        Buffer.BlockCopy(BitConverter.GetBytes(v), 0, b, at, 4)
    End Sub

    Public Shared Sub PutI16(b As Byte(), at As Integer, v As Short)
        Buffer.BlockCopy(BitConverter.GetBytes(v), 0, b, at, 2)
    End Sub

    ''' <summary>Writes the sum of pFrom..pTo - 4 at pTo.</summary>
    Public Shared Sub Seal(b As Byte(), pFrom As Integer, pTo As Integer)
        PutU32(b, pTo, SdCard.Card.AddSum(b, pFrom, pTo))
    End Sub

    ''' <summary>The three sections of system.sys.</summary>
    Public Shared Sub SealSystem(b As Byte())
        Seal(b, 0, 1020)
        Seal(b, 1024, 2556)
        Seal(b, 2560, 6140)
    End Sub

    ''' <summary>The travel block of system.sys.</summary>
    Public Shared Sub SealTravel(b As Byte())
        Seal(b, 6656, 6656 + 56316)
    End Sub

    ' ---- private members

    Private Const Any As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public

    ''' <summary>A form object without its constructor run, so no control is made on the test thread:
    ''' Mono's WindowsFormsSynchronizationContext posts through one static control made on the thread
    ''' that first makes a control; made here, the UI tests that follow never get their
    ''' BackgroundWorker reports.</summary>
    Public Shared Function Bare(Of T)() As T
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
    End Function

    ''' <summary>Calls a private method; ByRef arguments come back in args.</summary>
    Public Shared Function Invoke(target As Object, name As String, ParamArray args() As Object) As Object
        Try
            Return target.GetType().GetMethod(name, Any).Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>Calls a private function of mdlAvi.</summary>
    Public Shared Function InModule(name As String, ParamArray args() As Object) As Object
        Try
            Return GetType(mdlAvi).GetMethod(name, Any).Invoke(Nothing, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    Public Shared Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, Any).SetValue(target, value)
    End Sub

    ''' <summary>Clears mdlAvi's conversion buffers, so a conversion starts as on a fresh run.</summary>
    Public Shared Sub ResetConversion()
        For Each f As String In {"bytAvi", "bytIdx1"}
            GetType(mdlAvi).GetField(f, Any).SetValue(Nothing, Nothing)
        Next
    End Sub

End Class
