// Stand-in for MvvmValidation.ValidationHelper: rules registered for one or two targets (property names taken from
// the lambda, e.g. () => this.Name gives "Name") are run by Validate(target) and ValidateAll(); the last result of each
// rule is kept for DataErrorInfoAdapter.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Linq.Expressions;

namespace MvvmValidation
{
    public class ValidationHelper
    {
        private class Rule
        {
            public string[] Targets;
            public Func<RuleResult> Validate;
            public RuleResult LastResult;
        }

        private readonly List<Rule> _rules = new List<Rule>();

        public void AddRule(Expression<Func<object>> target, Func<RuleResult> validateDelegate)
        {
            _rules.Add(new Rule { Targets = new[] { GetPropertyName(target) }, Validate = validateDelegate });
        }

        public void AddRule(Expression<Func<object>> target1, Expression<Func<object>> target2, Func<RuleResult> validateDelegate)
        {
            _rules.Add(new Rule { Targets = new[] { GetPropertyName(target1), GetPropertyName(target2) }, Validate = validateDelegate });
        }

        /// <summary>The target must not be null, nor an empty or blank string.</summary>
        public void AddRequiredRule(Expression<Func<object>> target, string errorMessage)
        {
            var getValue = target.Compile();
            AddRule(target, () =>
            {
                var value = getValue();
                return RuleResult.Assert(value != null && !(value is string && string.IsNullOrWhiteSpace((string)value)), errorMessage);
            });
        }

        public ValidationResult Validate(Expression<Func<object>> target)
        {
            return Validate(GetPropertyName(target));
        }

        /// <summary>Runs the rules of one target, given by its name (or as the lambda's name).</summary>
        public ValidationResult Validate(object target)
        {
            var name = Convert.ToString(target);
            return Run(_rules.Where(r => r.Targets.Contains(name)));
        }

        public ValidationResult ValidateAll()
        {
            return Run(_rules);
        }

        /// <summary>The errors of the last run of the rules of one target (null: of all rules).</summary>
        internal ValidationResult GetResult(string target)
        {
            var result = new ValidationResult();
            foreach (var rule in _rules.Where(r => r.LastResult != null && (target == null || r.Targets.Contains(target))))
            {
                foreach (var error in rule.LastResult.Errors)
                {
                    result.AddError(target ?? rule.Targets[0], error);
                }
            }
            return result;
        }

        private static ValidationResult Run(IEnumerable<Rule> rules)
        {
            var result = new ValidationResult();
            foreach (var rule in rules.ToList())
            {
                rule.LastResult = rule.Validate() ?? RuleResult.Valid();
                foreach (var error in rule.LastResult.Errors)
                {
                    result.AddError(rule.Targets.Length == 1 ? (object)rule.Targets[0] : rule.Targets, error);
                }
            }
            return result;
        }

        private static string GetPropertyName(Expression<Func<object>> expression)
        {
            var body = expression.Body;
            var unary = body as UnaryExpression;
            if (unary != null)
            {
                body = unary.Operand;
            }
            var member = body as MemberExpression;
            if (member == null)
            {
                throw new ArgumentException("The target must be a property, e.g. () => Name.", "expression");
            }
            return member.Member.Name;
        }
    }
}
