/*
 * Builds a predicate over untyped items that reads one named property and compares it with a
 * filter string by a chosen operation. The property is read through a run-time member lookup for
 * objects implementing IDynamicMetaObjectProvider, otherwise as a typed property after casting to
 * objType; ExpressionHelper then produces the predicate.
 */
using System;
using System.Dynamic;
using System.Linq.Expressions;
using Microsoft.CSharp.RuntimeBinder;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    /// <summary>
    /// Filtering Helper
    /// </summary>
    public abstract class FilteringHelper
    {
        /// <summary>
        /// With only a private constructor, the static method is the sole way to use the class.
        /// </summary>
        private FilteringHelper()
        {
        }

        public static Predicate<object> GenerateFilterPredicate(string propertyName, string filterValue, Type objType, Type propType, FilterOperation operation, string stringFormat = null)
        {
            Predicate<object> result;
            Expression instance = null;
            // The parameter is typed object so the result fits Predicate<object>; TypeAs gives
            // null instead of throwing for an item that is not objType.
            ParameterExpression parameter = Expression.Parameter(typeof(object), "x");
            UnaryExpression currentvalue = Expression.TypeAs(parameter, objType);
            ConstantExpression constantvalue = Expression.Constant(filterValue);
            // Dynamic objects have no static property to bind, so the member is resolved at run
            // time by the C# runtime binder and read from the untyped parameter.
            if (typeof(IDynamicMetaObjectProvider).IsAssignableFrom(objType))
            {
                instance = Expression.Dynamic(Microsoft.CSharp.RuntimeBinder.Binder.GetMember(CSharpBinderFlags.None, propertyName, objType, new[] { CSharpArgumentInfo.Create(CSharpArgumentInfoFlags.None, null) }), typeof(object), parameter);
            }
            else
            {
                // Expression.Property throws ArgumentException when objType has no such property,
                // so a wrong name fails while the predicate is built, not per item.
                instance = Expression.Property(currentvalue, propertyName);
            }

            // Text operations pass the filter as a constant with a method name and stringFormat;
            // comparison operations pass the raw string with propType to ExpressionHelper.
            switch (operation)
            {
                case FilterOperation.Contains:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateGeneric(instance, constantvalue, propType, parameter, "Contains", stringFormat);
                    break;
                case FilterOperation.Equals:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateEquals(instance, filterValue, propType, parameter);
                    break;
                case FilterOperation.NotEquals:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateNotEquals(instance, filterValue, propType, parameter);
                    break;
                case FilterOperation.StartsWith:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateGeneric(instance, constantvalue, propType, parameter, "StartsWith", stringFormat);
                    break;
                case FilterOperation.EndsWith:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateGeneric(instance, constantvalue, propType, parameter, "EndsWith", stringFormat);
                    break;
                case FilterOperation.GreaterThanOrEqualTo:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateGreaterThanEqual(instance, filterValue, propType, parameter);
                    break;
                case FilterOperation.LessThanOrEqualTo:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateLessThanEqual(instance, filterValue, propType, parameter);
                    break;
                case FilterOperation.GreaterThan:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateGreaterThan(instance, filterValue, propType, parameter);
                    break;
                case FilterOperation.LessThan:
                    result = ixdeMex.Framework.WPF.Helpers.ExpressionHelper.GenerateLessThan(instance, filterValue, propType, parameter);
                    break;
                // Any other enum value, including an undefined cast number, is rejected.
                default:
                    throw new ArgumentException("operation not supported");
            }

            return result;
        }
    }
}
