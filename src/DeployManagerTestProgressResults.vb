''' <summary>
''' Progress and statistics of a running procedure test. Form1's test worker writes every control;
''' the minimum starts high and the maximum and error count at 0 so the first run replaces them.
''' </summary>
Public Class DeployManagerTestProgressResults

End Class
