/*
 * Collects formula texts by identifier, compiles them into one in-memory assembly, and fills the
 * dictionary itself with one A2LFormula per identifier. Both add overloads normalize the text
 * (whitespace removed, commas turned into dots), drop anything outside the allowed character set,
 * report unbalanced brackets, and let identical texts share one FormulasObject. buildAssembly then
 * writes one generated class per distinct text from resource templates, compiles them with
 * CSharpCodeProvider, and creates an IEvaluator for each compute and inverse text. The pending
 * lists are cleared after every build, so add calls must come before buildAssembly, and later
 * additions need another build.
 */
using bravelia.ASAP2.Formulas;
using Microsoft.CSharp;
using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using bravelia.Helpers;

namespace bravelia.ASAP2.Formulas {
    public sealed class A2LFormulaDict : Dictionary<string, A2LFormula> {
        /// <summary>
        /// Matches an identifier starting with a letter or underscore, with optional indexed
        /// suffixes, for example "X1[2]"; matching ignores case.
        /// </summary>
        private static readonly Regex regExSimpleRefs = new Regex(@"([A-Z_]+[A-Z0-9_]*(\[\d+\])*)", RegexOptions.IgnoreCase);
        /// <summary>
        /// Matches the $(NAME) form; group 1 holds the bare name, for example "K_1" from "$(K_1)".
        /// </summary>
        private static readonly Regex regExSimpleRefExt = new Regex(@"\$\(([A-Z_]+[A-Z0-9_]*(\[\d+\])*)\)", RegexOptions.IgnoreCase);
        /// <summary>
        /// The whole string must consist of these characters; \z anchors the match at the very end
        /// of the text.
        /// </summary>
        private static readonly Regex regExArithmetic = new Regex(@"^[A-Za-z0-9_\s+\-*/%&|^~!<>=?:()\[\]$.,]*\z");
        /// <summary>
        /// A dot followed by a letter marks member access; with it rejected, a dot can only stand
        /// as a decimal point or before a digit.
        /// </summary>
        private static readonly Regex regExMemberAccess = new Regex(@"\.\s*[A-Za-z_]");
        /// <summary>
        /// The first identifier that registered a given normalized text; later identifiers with the
        /// same text are pointed at its object.
        /// </summary>
        private readonly IDictionary<string, string> hashForms = new Dictionary<string, string>(); // formula, identifier
        /// <summary>
        /// Pending compute and inverse texts per identifier, consumed and cleared by buildAssembly.
        /// </summary>
        private readonly IDictionary<string, A2LFormulaDict.FormulasObject> formulasByIdentifier = new Dictionary<string, A2LFormulaDict.FormulasObject>();

        /// <summary>
        /// Empty or disallowed text is skipped without a message; only a bracket mismatch is
        /// reported, and only when a parser is given.
        /// </summary>
        public void add(A2LParser parser, string ident, string _formula) {
            string formula = removeWhiteSpaces(_formula);
            if (string.IsNullOrEmpty(formula)) return;
            if (!isArithmetic(formula)) return;
            if (checkBracketCount(formula) != -1)
                parser?.onParserMessage(new ParserEventArgs(parser.Project, MessageType.Error, string.Format(Properties.Resources.strFailedSCBracketsCount, formula)));
            else {
                if (hashForms.TryGetValue(formula, out string ident_existing)) {
                    // Identical text: the new identifier shares the object already registered, so
                    // the text is compiled only once.
                    formulasByIdentifier[ident] = formulasByIdentifier[ident_existing];
                } else {
                    formulasByIdentifier[ident] = new FormulasObject(formula);
                    hashForms[formula] = ident;
                }
            }
        }

        /// <summary>
        /// The identifier comes from the parent node's name. A disallowed or unbalanced inverse
        /// drops the whole formula, compute text included.
        /// </summary>
        public void add(A2LParser parser, A2LFORMULA formula) {
            A2LNODE node = formula.Parent;
            string formulaName = node.Name;
            string compute = removeWhiteSpaces(formula.Formula);
            if (string.IsNullOrEmpty(compute)) return;
            if (!isArithmetic(compute)) return;
            if (checkBracketCount(compute) != -1) {
                parser.onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strFailedBracketsCount, string.Empty)));
                return;
            }
            string inverse = null;
            if (!string.IsNullOrEmpty(formula.FormulaInv)) {
                inverse = removeWhiteSpaces(formula.FormulaInv);
                // FormulaInv held only whitespace; nothing is registered for this formula.
                if (string.IsNullOrEmpty(inverse)) return;
                if (!isArithmetic(inverse)) return;
                if (checkBracketCount(inverse) != -1) {
                    parser.onParserMessage(new ParserEventArgs(node, MessageType.Error, string.Format(Properties.Resources.strFailedBracketsCount, "inverse ")));
                    return;
                }
            }
            if (hashForms.TryGetValue(compute, out string formulaName_existing)) {
                FormulasObject fo = formulasByIdentifier[formulaName_existing];
                // Only the first inverse seen is kept; because the object is shared, every
                // identifier with this compute text gains that inverse.
                if (fo.InverseFormula == null) fo.InverseFormula = inverse;
                formulasByIdentifier[formulaName] = fo;
            } else {
                formulasByIdentifier[formulaName] = new FormulasObject(compute, inverse);
                hashForms[compute] = formulaName;
            }
        }

        /// <summary>
        /// Compiles in memory against System.dll and this library (which holds IEvaluator).
        /// The source is written to a temp file only on errors, so the reported line and column can
        /// be looked up. Returns null on any error.
        /// </summary>
        private static Assembly getFormulaAssembly(string code, A2LParser parser = null) {
            Assembly thisAssembly = Assembly.GetExecutingAssembly();
            string fileName = Path.Combine(Path.GetTempPath(), Path.ChangeExtension(Path.GetRandomFileName(), ".cs"));
            // Directory of this library's code base, joined with its file name to reference the
            // library from the generated code.
            string exePath = Path.GetDirectoryName(new Uri(thisAssembly.EscapedCodeBase).LocalPath);
            using (CSharpCodeProvider codeProvider = new CSharpCodeProvider()) {
                CompilerParameters compilerParameters = new CompilerParameters();
                compilerParameters.TreatWarningsAsErrors = compilerParameters.IncludeDebugInformation = false;
                compilerParameters.GenerateInMemory = true;
                compilerParameters.ReferencedAssemblies.AddRange(new string[] { "System.dll", Path.Combine(exePath, Path.GetFileName(thisAssembly.Location)) });
                CompilerResults compile = codeProvider.CompileAssemblyFromSource(compilerParameters, new string[] { code });
                if (compile.Errors != null && compile.Errors.HasErrors) {
                    File.WriteAllText(fileName, code);
                    parser?.showFile(fileName);
                    foreach (CompilerError err in compile.Errors)
                        parser?.onParserMessage(new ParserEventArgs(parser.Project, MessageType.Error, string.Format(Properties.Resources.strFormulaCompError, err.ErrorText, err.Line, err.Column, fileName)));
                    return null;
                }
                return compile.CompiledAssembly;
            }
        }

        /// <summary>
        /// Generates one class per distinct formula text (a compute text that is also another
        /// formula's inverse may get a second class), named from a running counter starting at
        /// 0, then compiles everything in one assembly. The finally block clears the pending lists
        /// even when compilation fails, so every call starts empty.
        /// </summary>
        public void buildAssembly(A2LParser parser, IDictionary<string, string> systemConstants) {
            try {
                // Start time for the compile duration reported at the end.
                int ticks = Environment.TickCount;
                StringBuilder sb = new StringBuilder();
                // add constants to code
                if (systemConstants != null) analyseConstants(sb, systemConstants);

                // prepare code
                Dictionary<string, string> code2Name = new Dictionary<string, string>();
                int counter = 0;
                foreach (var f in this.formulasByIdentifier) {
                    FormulasObject fobj = f.Value;
                    // Skips the entry only when its compute text and, if present, its inverse text
                    // already have a generated class.
                    if (!code2Name.ContainsKey(fobj.ComputeFormula) || (fobj.InverseFormula != null && !code2Name.ContainsKey(fobj.InverseFormula))) {
                        // When constants were written first, the builder is not empty and already
                        // holds the header, so it is not added twice.
                        if (sb.Length == 0) sb.AppendLine(Properties.Resources.strFormulaAssemblyHeader);
                        string formula = fobj.ComputeFormula;
                        string[] parts = funktionWeed(ref formula);
                        // A bare identifier such as "X" returns parts ["X"] equal to the text
                        // itself and gets no class; "X*2" gets a one-parameter class and "3*2" a
                        // parameterless one.
                        if (!(parts.Length == 1 && parts[0] == formula)) {
                            sb.AppendFormat(Properties.Resources.strFormulaClass, string.Format(Properties.Resources.strFormulaName, counter));
                            code2Name[fobj.ComputeFormula] = counter.ToString();
                            counter++;
                            if (parts.Length == 0)
                                sb.AppendFormat(Properties.Resources.strFormulaFunction, formula);
                            else
                                sb.AppendFormat(Properties.Resources.strFormulaFunctionParm, parts[0], formula);

                            if (fobj.InverseFormula != null) {
                                if (!code2Name.ContainsKey(fobj.InverseFormula)) {
                                    formula = fobj.InverseFormula;
                                    parts = funktionWeed(ref formula);
                                    sb.AppendFormat(Properties.Resources.strFormulaClass, string.Format(Properties.Resources.strFormulaName, counter));
                                    code2Name[fobj.InverseFormula] = counter.ToString();
                                    counter++;
                                    if (parts.Length == 0)
                                        sb.AppendFormat(Properties.Resources.strFormulaFunction, formula);
                                    else
                                        sb.AppendFormat(Properties.Resources.strFormulaFunctionParm, parts[0], formula);
                                }
                            }
                        }
                    }
                }

                // code available?
                if (sb.Length == 0) return;

                // compile generated code
                sb.Append("}");
                Assembly assembly = getFormulaAssembly(sb.ToString(), parser);
                if (assembly == null) return;

                // create instances
                foreach (var f in this.formulasByIdentifier) {
                    string identifier = f.Key;
                    FormulasObject fobj = f.Value;
                    // Identifiers whose compute text got no class, such as a bare identifier, get
                    // no dictionary entry.
                    if (code2Name.TryGetValue(fobj.ComputeFormula, out string realName)) {
                        // Type name is the namespace template plus the name template filled with
                        // the counter string recorded in code2Name.
                        IEvaluator ev = (IEvaluator)Activator.CreateInstance(assembly.GetType(string.Format(Properties.Resources.strFormulaNS + Properties.Resources.strFormulaName, realName)));
                        IEvaluator iev = null;
                        if (fobj.InverseFormula != null) {
                            // The inverse normally got a counter name in the same pass; if it
                            // has none, no inverse evaluator is created.
                            if (code2Name.TryGetValue(fobj.InverseFormula, out realName))
                                iev = (IEvaluator)Activator.CreateInstance(assembly.GetType(string.Format(Properties.Resources.strFormulaNS + Properties.Resources.strFormulaName, realName)));
                        }
                        // Sets or overwrites the public entry for this identifier; the inverse
                        // evaluator may be null.
                        this[identifier] = new A2LFormula(ev, iev);
                    }
                }

                // The timing message needs a parser; without one the build ends silently.
                if (parser == null) return;
                ticks = Environment.TickCount - ticks;
                parser.onParserMessage(new ParserEventArgs(parser.Project, MessageType.Info, string.Format(Properties.Resources.strFormulaCompileMsg, ticks)));
            } finally {
                formulasByIdentifier.Clear();
                hashForms.Clear();
            }
        }

        /// <summary>
        /// Rewrites compute in place and returns the identifiers left as parameters. Each $(NAME)
        /// becomes the constant-reference template and is recorded so it is not treated again.
        /// Known math function names are swapped for their C# forms, a lone e or E is not
        /// collected, and every other identifier is returned, once per occurrence.
        /// </summary>
        private static string[] funktionWeed(ref string compute) {
            List<string> result = new List<string>();
            StringBuilder newComp = new StringBuilder(compute);
            Dictionary<string, object> replaced = new Dictionary<string, object>();
            // replace external refs
            MatchCollection matches = regExSimpleRefExt.Matches(compute);
            for (int i = 0; i < matches.Count; i++) {
                String mx = matches[i].Groups[1].Value;
                string repl = string.Format(Properties.Resources.strFormulaConstRef, mx);
                newComp.Replace("$(" + mx + ")", repl);
                replaced[repl] = null;
            }
            compute = newComp.ToString();

            // functions + constants
            matches = regExSimpleRefs.Matches(compute);
            for (int i = 0; i < matches.Count; i++) {
                String mx = matches[i].Groups[1].Value;
                if (!replaced.ContainsKey(mx)) {
                    if (!string.IsNullOrEmpty(Helpers.CToCSharpMath.getFunction(mx))) {
                        newComp.Replace(mx, Helpers.CToCSharpMath.getFunction(mx));
                        replaced[mx] = null;
                    } else if (!string.Equals(mx, "e", StringComparison.OrdinalIgnoreCase))
                        result.Add(mx);
                }
            }
            compute = newComp.ToString();
            return result.ToArray();
        }

        /// <summary>
        /// Also turns commas into dots, for example "1,5 * X" becomes "1.5*X".
        /// </summary>
        private static string removeWhiteSpaces(string s) {
            StringBuilder sb = new StringBuilder(s); // remove all white spaces
            sb.Replace(" ", string.Empty);
            sb.Replace("\t", string.Empty);
            sb.Replace("\r", string.Empty);
            sb.Replace("\n", string.Empty);
            sb.Replace(',', '.');
            return sb.ToString();
        }

        private static bool isArithmetic(string s) {
            // Null text is rejected.
            return s != null && regExArithmetic.IsMatch(s) && !regExMemberAccess.IsMatch(s);
        }

        /// <summary>
        /// Returns -1 when balanced; otherwise the index of the first unmatched ')' or the last
        /// index when a '(' stays open. "(a))" gives 3, "((a)" gives 3.
        /// </summary>
        private static int checkBracketCount(string s) {
            int count = 0;
            for (int i = 0; i < s.Length; i++) {
                if (s[i] == '(') count++;
                else if (s[i] == ')') count--;
                if (count < 0) return i;
            }
            return count == 0 ? -1 : s.Length - 1;
        }

        /// <summary>
        /// Writes one constant entry per key that is wholly a simple identifier. Numeric values are
        /// written with invariant culture; other values must pass the arithmetic check and are
        /// rewritten like formulas.
        /// </summary>
        private static void analyseConstants(StringBuilder sb, IDictionary<string, string> systemConstants) {
            StringBuilder nSb = new StringBuilder();
            nSb.AppendLine(Properties.Resources.strFormulaAssemblyHeader);
            nSb.AppendLine(Properties.Resources.strConstantsAssemblyHeader);
            double cv = 0;
            foreach (var sc in systemConstants) {
                Match match = regExSimpleRefs.Match(sc.Key);   // has to be simple identifier name
                if (!match.Success || match.Length != sc.Key.Length) continue;
                if (sc.Value.tryParse2DoubleVal(ref cv)) {
                    sb.AppendFormat(CultureInfo.InvariantCulture, Properties.Resources.strConstantsAssemblyEntry, sc.Key, cv);
                    continue;
                }
                if (!isArithmetic(sc.Value)) continue;
                // weed
                string s = sc.Value;
                string[] replaced = funktionWeed(ref s);
                StringBuilder sb2 = new StringBuilder();
                foreach (var r in replaced)
                    sb2.Append(r);
                // A value that is only a reference, such as "A", yields parts equal to its text
                // and is skipped; "A*2" or a pure expression like "2*3" is written.
                if (sb2.Length == 0 || sb2.ToString() != s.Replace(" ", string.Empty).Replace("\t", string.Empty)) {
                    string n = sc.Key.Trim().Replace(" ", "_0_").Replace("\t", "_0_");
                    sb.AppendFormat(Properties.Resources.strConstantsAssemblyEntry, n, s);
                }
            }
            // The header is prepended and the closing brace appended only when at least one
            // constant was written.
            if (sb.Length > 0) {
                sb.Insert(0, nSb);
                sb.AppendLine("}");
            }
        }

        private sealed class FormulasObject {
            internal readonly string ComputeFormula;
            /// <summary>
            /// Not readonly because add may fill the inverse later on an already shared object.
            /// </summary>
            internal string InverseFormula;
            internal FormulasObject(string compute) {
                ComputeFormula = compute;
                InverseFormula = null;
            }
            internal FormulasObject(string compute, string inverse) {
                ComputeFormula = compute;
                InverseFormula = inverse;
            }
        }
    }
}
