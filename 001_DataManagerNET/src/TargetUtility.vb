' Declares TargetUtility as a public class with no members or behavior.
Option Explicit On

Public Class TargetUtility


End Class
