using Microsoft.VisualBasic.ApplicationServices;

namespace ConsoleApplication1.My
{
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("MyTemplate", "10.0.0.0")]
    [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Never)]
    internal class MyApplication : ConsoleApplicationBase
    {

        public MyApplication() : base()
        {
        }
    }
}
