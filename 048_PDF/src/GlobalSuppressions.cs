using System.Diagnostics.CodeAnalysis;

[assembly: SuppressMessage ( "Microsoft.Design" , "CA1062:Validate arguments of public methods" , MessageId = "0" )]
[assembly: SuppressMessage ( "Microsoft.Design" , "CA2210:AssembliesShouldHaveValidStrongNames" )]
[assembly: SuppressMessage ( "Microsoft.Usage" , "CA2241:ProvideCorrectArgumentsToFormattingMethods" , MessageId="System.OverflowException.#ctor(System.String,System.String)")]
[assembly: SuppressMessage("Microsoft.Usage", "CA2241:ProvideCorrectArgumentsToFormattingMethods", MessageId = "System.TimeoutException.#ctor(System.String,System.String)")]
[assembly: SuppressMessage("Microsoft.Usage", "CA2241:ProvideCorrectArgumentsToFormattingMethods", MessageId = "System.ArgumentOutOfRangeException.#ctor(System.String,System.Object[])")]
[assembly: SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Scope = "member", Target = "SELVOLIO.SA.Core.EventHandlerList..ctor()")]
[assembly: SuppressMessage("Microsoft.Reliability", "CA2001:AvoidCallingProblematicMethods", Scope = "member", Target = "SELVOLIO.SA.Central.Data.PDF.PDFHelper.#IsEncrypted(System.String)")]
