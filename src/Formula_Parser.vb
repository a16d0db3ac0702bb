Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic

Module Formula_Parser

    ' ==============================================================

    ' PROCEDURE     : FormulaParserLib_SetFormula
    ' DESCRIPTION   : Initiate the parse process

    ' formula       : the formula you are trying to parse
    Declare Function FormulaParserLib_SetFormula Lib "MathsFormula.dll" (ByVal formula As String) As Integer

    ' ==============================================================

    ' PROCEDURE     : FormulaParserLib_IsValid
    ' DESCRIPTION   : parse the formula
    ' RETURN        : 1 if the formula is valid
    Declare Function FormulaParserLib_IsValid Lib "MathsFormula.dll" (ByVal formula As String) As Integer

    ' ==============================================================

    ' PROCEDURE     : FormulaParserLib_Parse
    ' DESCRIPTION   : parse the formula
    Declare Function FormulaParserLib_Parse Lib "MathsFormula.dll" () As Integer

    ' ==============================================================

    ' PROCEDURE     : FormulaParserLib_GetStatementNumber
    ' DESCRIPTION   : Get the total number of statements generated 
    '                 once yyparse() is run
    Declare Function FormulaParserLib_GetStatementNumber Lib "MathsFormula.dll" (ByRef num As Integer) As Integer

    ' ==============================================================

    ' PROCEDURE     : FormulaParserLib_GetStatement 
    ' DESCRIPTION   : Get the arguments of a statement proposed by 
    '                 the parser between the context of a user interface
    '                 object and a source code object
    Declare Function FormulaParserLib_GetStatement Lib "MathsFormula.dll" (ByVal num As Integer, ByVal arg1 As String, ByVal arg2 As String, ByVal oper As String, ByVal funct As String, ByVal res As String) As Integer

End Module
