using System.Reflection;
using Microsoft.JScript;
using System.Runtime.CompilerServices;

// General Information about an assembly is controlled through the following 
// set of attributes. Change these attribute values to modify the information
// associated with an assembly.

// Review the values of the assembly attributes

[assembly: AssemblyTitle("JPackage")]
[assembly: AssemblyDescription("")]
[assembly: AssemblyCompany("")]
[assembly: AssemblyProduct("JPackage")]
[assembly: AssemblyCopyright("Copyright ©  2021")]
[assembly: AssemblyTrademark("")]


// Setting ComVisible to false makes the types in this assembly not visible 
// to COM components.  If you need to access a type in this assembly from 
// COM, set the ComVisible attribute to true on that type.

[assembly: System.Runtime.InteropServices.ComVisible(false)]
[assembly: System.Runtime.InteropServices.Guid("6b1ec98b-b719-4a83-b142-f551532716da")]

// Version information for an assembly consists of the following four values:
//
//      Major Version
//      Minor Version 
//      Build Number
//      Revision
//

[assembly: AssemblyVersion("0.0.0.0")]

[CompilerGlobalScopeAttribute()]
public class ScriptGlobalScope : GlobalScope
{
    public ScriptGlobalScope(GlobalScope enclosing)
		: base(enclosing, enclosing.engine)
	{
	}

	public object CreateJPackage()
	{
		Package.JScriptPackage("JPackage", this.engine);
		return null;
	}
}
