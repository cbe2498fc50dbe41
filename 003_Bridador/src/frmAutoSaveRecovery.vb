''' <summary>
''' Lists autosaved files left by a Bridador that did not shut down properly. The caller fills
''' LblExplanation and TxtFileList and reads the answer: Yes opens their folders, No deletes them,
''' Cancel keeps them for next time.
''' </summary>
Friend Class frmAutoSaveRecovery
    Inherits System.Windows.Forms.Form
End Class
