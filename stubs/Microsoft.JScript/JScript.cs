// Stand-in for Microsoft.JScript (not in Mono): the types and members that JPackage's JClass and
// ScriptGlobalScope call. Eval.JScriptEvaluate hands the text to the Jint interpreter.
using System;
using System.Globalization;

namespace Microsoft.JScript.Vsa
{
    public class VsaEngine
    {
        internal readonly System.Collections.Generic.Stack<ScriptObject> Stack = new System.Collections.Generic.Stack<ScriptObject>();
        internal readonly Jint.Engine Jint = new Jint.Engine();

        public static VsaEngine CreateEngineWithType(RuntimeTypeHandle callingTypeHandle) { return new VsaEngine(); }
        public ScriptObject ScriptObjectStackTop() { return Stack.Peek(); }
        public ScriptObject PopScriptObject() { return Stack.Pop(); }
    }
}

namespace Microsoft.JScript
{
    using Microsoft.JScript.Vsa;

    public interface INeedEngine
    {
        VsaEngine GetEngine();
        void SetEngine(VsaEngine engine);
    }

    public enum JSFunctionAttributeEnum { None = 0, HasStackFrame = 8 }

    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Constructor)]
    public class JSFunctionAttribute : Attribute
    {
        public JSFunctionAttribute(JSFunctionAttributeEnum value) { }
    }

    public abstract class ScriptObject
    {
        public VsaEngine engine;
    }

    public class GlobalScope : ScriptObject
    {
        public GlobalScope(GlobalScope parent, VsaEngine engine) { this.engine = engine; }
    }

    public class JSLocalField
    {
        public JSLocalField(string name, RuntimeTypeHandle handle, int slotNumber) { }
    }

    public sealed class StackFrame : ScriptObject
    {
        public object[] localVars;

        public static void PushStackFrameForMethod(object thisob, JSLocalField[] fields, VsaEngine engine)
        {
            engine.Stack.Push(new StackFrame { engine = engine, localVars = new object[fields.Length] });
        }
    }

    public static class Package
    {
        public static void JScriptPackage(string rootName, VsaEngine engine) { }
    }

    public static class Eval
    {
        /// <summary>
        /// The unsafe option is ignored, and the text runs in the engine's shared Jint instance
        /// rather than in the scope on the engine's stack, unlike JScript's eval, which evaluates
        /// within the caller's current scope.
        /// </summary>
        public static object JScriptEvaluate(object source, object unsafeOption, VsaEngine engine)
        {
            return engine.Jint.Evaluate(Convert.ToString(source, true)).ToObject();
        }
    }

    public static class Convert
    {
        public static string ToString(object value, bool explicitOK)
        {
            if (value == null) return "undefined";
            if (value is double d) return Jint.Native.JsNumber.Create(d).ToString();
            return System.Convert.ToString(value, CultureInfo.InvariantCulture);
        }
    }
}
