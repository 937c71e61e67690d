''' <summary>The program's names and codes, shared by the add-in and the ticker program.</summary>
Public Module modConstants
    Public Const _ProgramCompany As String = "ValneRio"
    Public Const _ProgramName As String = "TickerPoint"
    ''' <summary>The ribbon tab's label.</summary>
    Public Const _ProgramGroupName As String = "TickerPoint"
    ''' <summary>Not empty: the licence checks at start-up and at slide show begin stay in force.</summary>
    Public Const _ProductCode As String = "TP30"
    Public Const _Language As String = "EN"
End Module
