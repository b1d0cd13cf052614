using System;
using System.Linq;
using System.Runtime.CompilerServices;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Helpers
{
    /// <summary>
    /// Helper for dealing with multiple predicates.
    /// </summary>
    public sealed class PredicateHelper
	{

		#region 'Constructors

		/// <summary>
		/// Static instance only.
		/// </summary>
		private PredicateHelper()
		{
		}

		#endregion

		#region 'Methods

		/// <summary>
		/// Creates a single predicate from the passed predicate array, 
		/// where any match will return true from the new predicate.
		/// </summary>
		/// <param name="predicates">The predicates.</param>
		public static Predicate<T> Or<T>(params Predicate<T>[] predicates)
		{
			// Stops at the first predicate that returns true, and an empty array gives false. The
			// params array is captured, so later changes to it affect the result.
			return item => {
				var loopTo = predicates.Length - 1;
				for (var i = 0; i <= loopTo; i++)
				{
					if (predicates[i](item))
					{
						return true;
					}
                }

                return false;
            };
		}

		/// <summary>
		/// Creates a single predicate from the passed predicate array, 
		/// where all conditions must return true for the new predicate to match true.
		/// </summary>
		/// <param name="predicates">The predicates.</param>
		public static Predicate<T> And<T>(params Predicate<T>[] predicates)
		{
			// Stops at the first predicate that returns false, and an empty array gives true.
			return item => {
				var loopTo = predicates.Length - 1;
				for (var i = 0; i <= loopTo; i++)
				{
					if (!predicates[i](item))
					{
						return false;
					}
				}

				return true;
			};
		}

		#endregion

	}


    /// <summary>
    /// These take no this parameter, so they are called as PredicateExtension.And(a, b) rather than
    /// on the predicate.
    /// </summary>
    [StandardModule]
    public sealed class PredicateExtension
    {

        /// <summary>
        /// Extends the passed predicate with another predicate, 
        /// returning a new predicate where all conditions must return true to match true.
        /// </summary>
        /// <param name="original">The original predicate without the new predicate applied.</param>
        /// <param name="newPredicate">The new predicate to extend the existing predicate with.</param>
        public static Predicate<T> And<T>(Predicate<T> original, Predicate<T> newPredicate)
        {
            // newPredicate runs only when original returns true.
            return x => original(x) && newPredicate(x);
        }

        /// <summary>
        /// Extends the passed predicate with another predicate, 
        /// returning a new predicate where any match will return true from the new predicate.
        /// </summary>
        /// <param name="original">The original predicate without the new predicate applied.</param>
        /// <param name="newPredicate">The new predicate to extend the existing predicate with.</param>
        public static Predicate<T> Or<T>(Predicate<T> original, Predicate<T> newPredicate)
        {
            // newPredicate runs only when original returns false.
            return x => original(x) || newPredicate(x);
        }

    }
}
