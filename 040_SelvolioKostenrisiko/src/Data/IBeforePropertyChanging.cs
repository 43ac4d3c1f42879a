using System;

namespace Selvolio.Kostenrisiko.Data
{
    [System.CodeDom.Compiler.GeneratedCodeAttribute("ClassGeneratorForNotification", "19.9.3.0")]
    public interface IBeforePropertyChanging
    {
        
        event System.EventHandler<BeforePropertyChangingEventArgs> BeforePropertyChanging;
    }
}
