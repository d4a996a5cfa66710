/*
 * Builds a boolean filter over T step by step, starting from constant true, constant false or a
 * given lambda, and folds in further conditions with short-circuit And or Or.
 */
using System;
using System.Linq;
using System.Linq.Expressions;

namespace Cimiratkitolto.Logic
{
    public class ExpressionBuilder<T>
    {
        protected static readonly Expression<Func<T, bool>> TrueExpression = _ => true;
        protected static readonly Expression<Func<T, bool>> FalseExpression = _ => false;

        private Expression<Func<T, bool>> _exp;

        public ExpressionBuilder(bool startExpressionValue)
        {
            _exp = startExpressionValue ? TrueExpression : FalseExpression;
        }

        public ExpressionBuilder(Expression<Func<T, bool>> expression)
        {
            _exp = expression;
        }


        public void And(Expression<Func<T, bool>> expression)
        {
            // The new lambda is invoked on the existing parameter, so the result keeps one
            // parameter, e.g. true && Invoke(x => x.A, x).
            var invokedExpr = Expression.Invoke(expression, _exp.Parameters.Cast<Expression>());
            _exp = Expression.Lambda<Func<T, bool>>(Expression.AndAlso(_exp.Body, invokedExpr), _exp.Parameters);
        }


        public void Or(Expression<Func<T, bool>> expression)
        {
            // Starting from false, the first Or in effect becomes the whole condition.
            var invokedExpr = Expression.Invoke(expression, _exp.Parameters.Cast<Expression>());
            _exp = Expression.Lambda<Func<T, bool>>(Expression.OrElse(_exp.Body, invokedExpr), _exp.Parameters);
        }

        public Expression<Func<T, bool>> GetExpression()
        {
            return _exp;
        }
    }
}
