''' <summary>
''' يحتفظ بمعلومات و إعدادات تهم التطبيق
''' </summary>
Public Module AppSetInfo
    ''' <summary>
    ''' هل التطبيق سيعمل ببرنامج عربي
    ''' </summary>
    ''' <remarks>
    ''' إن لم تكن قيمة العلم صحيحة، يفترض اعتبار البرنامح إنجليزيًا
    ''' </remarks>
    Public Property isArabic As Boolean = False

End Module
