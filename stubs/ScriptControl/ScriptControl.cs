// Stand-in for MSScriptControl.ScriptControl, the script control COM object (no COM here). The
// battery-refresh page has it evaluate its 0/1 criteria ("1 or 0 and 1") in VBScript, where
// And/Or/Not on 0 and 1 work bit by bit; Eval computes the same through DataTable.Compute.
using System.Data;
using System.Text.RegularExpressions;

namespace MSScriptControl
{
    public class ScriptControl
    {
        public string Language { get; set; }

        /// <summary>The expression's value: 1 when it holds, 0 when not.</summary>
        public object Eval(string expression)
        {
            string logical = Regex.Replace(expression, @"\b\d+\b", "($0 <> 0)");
            return (bool)new DataTable().Compute(logical, null) ? 1 : 0;
        }
    }
}
