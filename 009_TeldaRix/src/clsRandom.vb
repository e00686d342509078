Option Strict On
Option Explicit On

Imports System.Text
Imports System.Runtime.InteropServices

<ComVisible(True)>
<ClassInterface(ClassInterfaceType.None)>
Public Class clsRandom
    Implements _clsRandom
    ''' <summary>
    ''' Zufallszahl im Range LowerBound inkl bis UpperBound inkl
    ''' </summary>
    ''' <returns>Zufallszahl als Integer</returns>
    <ComVisible(False)>
    Public Shared Function GetRandomNo(intLowerBoundIncl As Integer, intUpperBoundIncl As Integer, Optional intSeedVal As Integer = -1, Optional intSleepMillisecForNewAutoSeed As Integer = 0) As Integer
        Dim rnd As Random
        ' -1 means a fresh automatic seed, so -1 itself cannot be passed as an explicit seed.
        If intSeedVal = -1 Then
            If intSleepMillisecForNewAutoSeed > 0 Then
                ' Optional pause requested by the caller before creating Rnd.
                Threading.Thread.Sleep(intSleepMillisecForNewAutoSeed)
            End If
            rnd = New Random(Guid.NewGuid().GetHashCode())
        Else
            ' A fresh Random with the same seed yields the same first value, so a fixed seed
            ' returns the same number on every call.
            rnd = New Random(intSeedVal)
        End If

        ' Next excludes its upper bound, so the +1 makes it inclusive: 1 and 6 give Next(1, 7),
        ' one of 1 to 6. Invalid bounds, or an upper bound of Integer.MaxValue, throw to the
        ' caller.
        Return rnd.Next(intLowerBoundIncl, intUpperBoundIncl + 1)

    End Function
    ''' <summary>
    ''' Zufallszahl im Range LowerBound inkl bis UpperBound inkl
    ''' </summary>
    ''' <returns>Zufallszahl als Integer</returns>
    <ComVisible(True)>
    Public Function GetRandomNoCOM(intLowerBoundIncl As Integer, intUpperBoundIncl As Integer, Optional intSeedVal As Integer = -1, Optional intSleepMillisecForNewAutoSeed As Integer = 0) As Integer Implements _clsRandom.GetRandomNoCOM
        ' Shared members are not reachable through COM, so this instance member forwards to
        ' GetRandomNo.
        GetRandomNoCOM = GetRandomNo(intLowerBoundIncl, intUpperBoundIncl, intSeedVal, intSleepMillisecForNewAutoSeed)
    End Function
    ''' <summary>
    ''' Function that creates a String of Characters that consists of Blocks.
    ''' The separation character between the Blocks can be spceified and defaults to "-" hypen or minus or similar.
    ''' Only if Number of Blocks are > 1. Last Block has no Separator.
    ''' </summary>
    ''' <param name="intLenBlock">Integer Length of Block Characters. Minimum 1</param>
    ''' <param name="intBlocks">Integer Number of Blocks. Minimum 1</param>
    ''' <param name="strBlockSepChr">String Separator between the Blocks</param>
    ''' <param name="strCharList">String Comma-separated list of Characters where Block Characters are chosen from</param>
    ''' <param name="blnDoRandomUCASElcase">Boolean if each Character should be converted to random Upper and Lowercase</param>
    ''' <param name="intRndSeedSleep_ms">Integer Number of Milliseconds to sleep to ensure new Seed value for RND Object</param>
    ''' <returns>A random String of Characters consiting of Blocks</returns>
    ''' <remarks>All Parameters are optional. 
    ''' If strCharList is included, strBlockSepChr must be also included.</remarks>
    <ComVisible(False)>
    Public Shared Function CreateRandomCode(Optional intLenBlock As Integer = 4, Optional intBlocks As Integer = 4, Optional strBlockSepChr As String = "-", Optional strCharList As String = "0,1,2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,l,m,n,o,p,q,r,s,t,u,v,w,x,y,z", Optional blnDoRandomUCASElcase As Boolean = False, Optional intRndSeedSleep_ms As Integer = 0) As String

        Dim strRet As String
        Dim sb As New StringBuilder
        ' Entries may be longer than one character, and a repeated entry is drawn more often:
        ' "a,a,b" yields "a" two times in three.
        Dim strChars() As String = Split(strCharList, ",")
        Dim upperBound As Integer = strChars.GetUpperBound(0)
        Dim strRndCharOneChr As String = ""
        Try
            'Optional pause requested by the caller before creating Rnd:
            Threading.Thread.Sleep(intRndSeedSleep_ms)
            Dim rndChar As New System.Random(Guid.NewGuid().GetHashCode())
            ' The defaults give four blocks of four with three separators, 19 characters. A count
            ' below 1 skips its loop, so zero blocks give "".
            For intBl As Integer = 1 To intBlocks
                For intChr As Integer = 1 To intLenBlock
                    strRndCharOneChr = strChars(rndChar.Next(0, upperBound + 1))
                    If blnDoRandomUCASElcase Then
                        ' Next(1, 3) returns 1 or 2, so each character is upper case about half
                        ' the time.
                        If rndChar.Next(1, 3) Mod 2 = 0 Then
                            strRndCharOneChr = strRndCharOneChr.ToUpper
                        Else
                            strRndCharOneChr = strRndCharOneChr.ToLower
                        End If
                    End If
                    sb.Append(strRndCharOneChr)
                Next
                If intBl < intBlocks Then
                    sb.Append(strBlockSepChr)
                End If
            Next

            strRet = sb.ToString
        Catch ex As Exception
            ' Any exception shows a message box and returns Nothing, so callers must check for
            ' Nothing.
            MsgBox(ex.Message & vbCrLf & ex.Source)
            strRet = Nothing
        End Try
        Return strRet

    End Function
    <ComVisible(True)>
    Public Function CreateRandomCodeCOM(Optional intLenBlock As Integer = 4, Optional intBlocks As Integer = 4, Optional strBlockSepChr As String = "-", Optional strCharList As String = "0,1,2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,l,m,n,o,p,q,r,s,t,u,v,w,x,y,z", Optional blnDoRandomUCASElcase As Boolean = False, Optional intRndSeedSleep_ms As Integer = 0) As String Implements _clsRandom.CreateRandomCodeCOM
        CreateRandomCodeCOM = CreateRandomCode(intLenBlock, intBlocks, strBlockSepChr, strCharList, blnDoRandomUCASElcase, intRndSeedSleep_ms)
    End Function
    <ComVisible(True)>
    Public Interface _clsRandom
        <DispId(1)>
        <ComVisible(True)>
        Function GetRandomNoCOM(intLowerBoundIncl As Integer, intUpperBoundIncl As Integer, Optional intSeedVal As Integer = -1, Optional intSleepMillisecForNewAutoSeed As Integer = 0) As Integer
        <DispId(2)>
        <ComVisible(True)>
        Function CreateRandomCodeCOM(Optional intLenBlock As Integer = 4, Optional intBlocks As Integer = 4, Optional strBlockSepChr As String = "-", Optional strCharList As String = "0,1,2,3,4,5,6,7,8,9,a,b,c,d,e,f,g,h,i,j,k,l,m,n,o,p,q,r,s,t,u,v,w,x,y,z", Optional blnDoRandomUCASElcase As Boolean = False, Optional intRndSeedSleep_ms As Integer = 0) As String
    End Interface
End Class
