/*
 * Evaluates a JScript expression string and returns its result as a string. JClass supplies a
 * JScript engine through INeedEngine, creating one on first request unless SetEngine has already
 * provided one. Evaluate uses that engine to run the expression and to hold a stack frame with its
 * argument and result, pushed before evaluation and popped in a finally block even when evaluation
 * throws.
 */
using System;
using Microsoft.JScript;
namespace JPackage
{
    /// <summary>
    /// The engine field is NonSerialized, so a deserialized instance has no engine and GetEngine
    /// creates a new one.
    /// </summary>
    [Serializable()]
    public class JClass : Microsoft.JScript.INeedEngine
    {
        // INeedEngine.GetEngine() implementation
        [NonSerialized()]
        private Microsoft.JScript.Vsa.VsaEngine jScriptEngine;
        
        Microsoft.JScript.Vsa.VsaEngine Microsoft.JScript.INeedEngine.GetEngine()
        {
            // Later calls return the same engine, so the push, evaluation and pop below all act on
            // one engine.
            if (jScriptEngine == null) {
                jScriptEngine = Microsoft.JScript.Vsa.VsaEngine.CreateEngineWithType(typeof(JPackage.JClass).TypeHandle);
            }
            return jScriptEngine;
        }
 
        void Microsoft.JScript.INeedEngine.SetEngine(Microsoft.JScript.Vsa.VsaEngine vsae)
        {
            // A null here makes the next GetEngine call create a fresh engine.
            jScriptEngine = vsae;
        }
        
        [Microsoft.JScript.JSFunctionAttribute(Microsoft.JScript.JSFunctionAttributeEnum.HasStackFrame)]
        public virtual string Evaluate(string strExp)
        {
            string return_value = default(string);
            // Slot 0 holds strExp and slot 1 the return value, matching the localVars indices used
            // below.
            Microsoft.JScript.StackFrame.PushStackFrameForMethod(this, new Microsoft.JScript.JSLocalField[] {
                new Microsoft.JScript.JSLocalField("strExp", typeof(string).TypeHandle, 0), 
                new Microsoft.JScript.JSLocalField("return value", typeof(string).TypeHandle, 1)}, ((Microsoft.JScript.INeedEngine)(this)).GetEngine());
            try {
                ((Microsoft.JScript.StackFrame)((Microsoft.JScript.INeedEngine)(this)).GetEngine().ScriptObjectStackTop()).localVars[0] = strExp;
                ((Microsoft.JScript.StackFrame)((Microsoft.JScript.INeedEngine)(this)).GetEngine().ScriptObjectStackTop()).localVars[1] = return_value;
                string evaluated;
                // Any result type becomes a string, so "1+2" returns "3".
                evaluated = Microsoft.JScript.Convert.ToString(Microsoft.JScript.Eval.JScriptEvaluate(strExp, null, ((Microsoft.JScript.INeedEngine)(this)).GetEngine()), true);
                // Both locals are read back from the frame after evaluation, and the evaluated
                // result then replaces the return value before both are stored again.
                strExp = Microsoft.JScript.Convert.ToString(((Microsoft.JScript.StackFrame)((Microsoft.JScript.INeedEngine)(this)).GetEngine().ScriptObjectStackTop()).localVars[0], true);
                return_value = Microsoft.JScript.Convert.ToString(((Microsoft.JScript.StackFrame)((Microsoft.JScript.INeedEngine)(this)).GetEngine().ScriptObjectStackTop()).localVars[1], true);
                return_value = evaluated;
                ((Microsoft.JScript.StackFrame)((Microsoft.JScript.INeedEngine)(this)).GetEngine().ScriptObjectStackTop()).localVars[0] = strExp;
                ((Microsoft.JScript.StackFrame)((Microsoft.JScript.INeedEngine)(this)).GetEngine().ScriptObjectStackTop()).localVars[1] = return_value;
                return return_value;
            } finally {
                ((Microsoft.JScript.INeedEngine)(this)).GetEngine().PopScriptObject();
            }
        }
        
    }
}
