using System.Reflection;

// Les informations générales relatives à un assembly dépendent de 
// l'ensemble d'attributs suivant. Changez les valeurs de ces attributs pour modifier les informations
// associées à un assembly.

[assembly: AssemblyTitle("RenbeTra.SmartFieldPackEditor")]
[assembly: AssemblyDescription("This control allows you to display and modify dates, numbers, or currency values in a field-structured UI. You can define your own fields and display format, edit the field value with the keyboard, the mouse or the control buttons, and control formatting by using built-in or user-defined events.")]
[assembly: AssemblyConfiguration("")]
[assembly: AssemblyCompany("RenbeTra Software Solutions")]
[assembly: AssemblyProduct("RenbeTra.SmartFieldPackEditor")]
[assembly: AssemblyCopyright("Copyright RenbeTra 2006")]
[assembly: AssemblyTrademark("")]
[assembly: AssemblyCulture("")]		

[assembly: AssemblyVersion("1.3.2.29")]
