// Stand-in for the workflow runtime that Main.cs and its expression root build on: a plain synchronous
// interpreter of the activity tree, with only the members they use. Expression texts are never compiled
// here; each one is evaluated through the compiled expression root set for the activity it belongs to.
using System.Activities.XamlIntegration;
using System.Collections.Generic;
using System.Linq;

namespace System.Activities
{
    public abstract class Activity
    {
        private Activity body;
        internal ICompiledExpressionRoot CompiledExpressionRoot;

        public string DisplayName { get; set; }

        protected Func<Activity> Implementation { get; set; }

        /// <summary>Runs the tree that the implementation returns; the implementation is called once per instance.</summary>
        internal virtual void Execute(ActivityContext context)
        {
            if (Implementation == null) return;
            body ??= Implementation();
            body.Execute(new ActivityContext(CompiledExpressionRoot));
        }
    }

    public abstract class ActivityWithResult : Activity
    {
        internal abstract object Evaluate(ActivityContext context);
    }

    /// <summary>The locations visible at one point of a run, innermost first, and the root their expressions go through.</summary>
    internal sealed class ActivityContext
    {
        private readonly ActivityContext parent;
        private readonly LocationReference reference;
        private readonly Location location;
        private readonly ICompiledExpressionRoot root;

        internal ActivityContext(ICompiledExpressionRoot root) => this.root = root;

        private ActivityContext(ActivityContext parent, LocationReference reference, object value)
        {
            this.parent = parent;
            this.reference = reference;
            location = new Location { Value = value };
            root = parent.root;
        }

        internal ActivityContext Declare(LocationReference reference, object value) => new ActivityContext(this, reference, value);

        internal object Evaluate(string expressionText, bool isReference)
        {
            var visible = new List<ActivityContext>();
            for (var scope = this; scope != null; scope = scope.parent)
                if (scope.reference != null && visible.All(v => v.reference.Name != scope.reference.Name)) visible.Add(scope);
            // In this stub, evaluation throws when there is no compiled root or the root lacks the
            // text, whereas the .NET Framework workflow runtime can compile a Visual Basic text
            // itself when the workflow runs.
            if (root == null || !root.CanExecuteExpression(expressionText, isReference, visible.Select(v => v.reference).ToList(), out int id))
                throw new NotSupportedException($"The compiled expression root does not hold the expression '{expressionText}'.");
            var locations = root.GetRequiredLocations(id).Select(name => visible.First(v => v.reference.Name == name).location).ToList();
            return root.InvokeExpression(id, locations);
        }
    }

    public abstract class LocationReference
    {
        public string Name { get; set; }
    }

    public sealed class Location
    {
        public object Value { get; set; }
    }

    public enum VariableModifiers { None }

    public abstract class Variable : LocationReference
    {
        public VariableModifiers Modifiers { get; set; }
        internal abstract object Default { get; }
    }

    public sealed class Variable<T> : Variable
    {
        /// <summary>
        /// Each variable starts at default(T) in this stub; the real Variable&lt;T&gt; can take its
        /// start value from a Default expression, which this stub lacks.
        /// </summary>
        internal override object Default => default(T);
    }

    public sealed class DelegateInArgument<T> : LocationReference
    {
    }

    public sealed class ActivityAction<T1, T2>
    {
        public DelegateInArgument<T1> Argument1 { get; set; }
        public DelegateInArgument<T2> Argument2 { get; set; }
        public Activity Handler { get; set; }
        public string DisplayName { get; set; }

        internal void Invoke(ActivityContext context, T1 argument1, T2 argument2) =>
            Handler?.Execute(context.Declare(Argument1, argument1).Declare(Argument2, argument2));
    }

    public abstract class Argument
    {
        public const int UnspecifiedEvaluationOrder = -1;
        public ActivityWithResult Expression { get; set; }
        public int EvaluationOrder { get; set; }
    }

    public class InArgument : Argument
    {
        internal object Get(ActivityContext context) => Expression?.Evaluate(context);
    }

    public sealed class InArgument<T> : InArgument
    {
        public InArgument() { }
        public InArgument(ActivityWithResult expression) => Expression = expression;
        internal new T Get(ActivityContext context) => (T)(base.Get(context) ?? default(T));
    }

    public class OutArgument : Argument
    {
        internal void Set(ActivityContext context, object value) => ((Location)Expression.Evaluate(context)).Value = value;
    }

    public sealed class OutArgument<T> : OutArgument
    {
        public OutArgument(ActivityWithResult expression) => Expression = expression;
    }

    /// <summary>
    /// Invoke returns nothing here, while the real WorkflowInvoker.Invoke returns the workflow's
    /// output arguments as a dictionary.
    /// </summary>
    public static class WorkflowInvoker
    {
        /// <summary>Runs the workflow to its end; an exception ends the run and reaches the caller.</summary>
        public static void Invoke(Activity workflow) => workflow.Execute(new ActivityContext(null));
    }
}

namespace System.Activities.XamlIntegration
{
    public interface ICompiledExpressionRoot
    {
        bool CanExecuteExpression(string expressionText, bool isReference, IList<LocationReference> locations, out int expressionId);
        IList<string> GetRequiredLocations(int expressionId);
        object InvokeExpression(int expressionId, IList<Location> locations);
    }
}

namespace System.Activities.Expressions
{
    public static class CompiledExpressionInvoker
    {
        public static void SetCompiledExpressionRootForImplementation(Activity target, ICompiledExpressionRoot compiledExpressionRoot) =>
            target.CompiledExpressionRoot = compiledExpressionRoot;
    }

    /// <summary>Takes the namespaces and references that a compiler would resolve texts in; no compiler stands behind it here.</summary>
    public static class TextExpression
    {
        public static void SetNamespacesForImplementation(object target, IList<string> namespaces) { }
        public static void SetReferencesForImplementation(object target, IList<AssemblyReference> references) { }
    }

    public sealed class AssemblyReference
    {
        public Reflection.AssemblyName AssemblyName { get; set; }
    }

    public sealed class Literal<T> : ActivityWithResult
    {
        public T Value { get; set; }
        internal override object Evaluate(ActivityContext context) => Value;
    }
}

namespace System.Activities.Statements
{
    public sealed class Sequence : Activity
    {
        public List<Variable> Variables { get; } = new();
        public List<Activity> Activities { get; } = new();

        internal override void Execute(ActivityContext context)
        {
            var scope = Variables.Aggregate(context, (outer, variable) => outer.Declare(variable, variable.Default));
            foreach (var activity in Activities) activity.Execute(scope);
        }
    }

    public sealed class If : Activity
    {
        public InArgument<bool> Condition { get; set; }
        public Activity Then { get; set; }

        internal override void Execute(ActivityContext context)
        {
            // This If has no Else branch, unlike the real If, which runs Else when Condition is
            // false.
            if (Condition.Get(context)) Then?.Execute(context);
        }
    }
}

namespace Microsoft.VisualBasic.Activities
{
    using System;
    using System.Activities;

    public sealed class VisualBasicValue<T> : ActivityWithResult
    {
        public VisualBasicValue(string expressionText) => ExpressionText = expressionText;
        public string ExpressionText { get; set; }
        internal override object Evaluate(ActivityContext context) => (T)context.Evaluate(ExpressionText, false);
    }

    public sealed class VisualBasicReference<T> : ActivityWithResult
    {
        public string ExpressionText { get; set; }
        internal override object Evaluate(ActivityContext context) => context.Evaluate(ExpressionText, true);
    }
}
