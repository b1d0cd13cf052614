/*
 * Merges several smart search results into one result. The name and color come from the first
 * entry, and the count is the sum of all entries. Name, color and count are fixed once the object
 * is built. Percent and the start and end angles are not computed here; they are public settable
 * values stored through SetValue.
 */
namespace ixdeMex.Launcher.ViewModels
{
    using ixdeMex.Framework.Core.MVVM;
    using System.Collections.Generic;
    using System.Linq;

    public class DashboardAggregateResultViewModel : NotificationObject, IDashboardSmartSearchResult
    {
        #region Fields

        private double _Percent;
        private double _StartAngle;
        private double _EndAngle;

        #endregion

        #region Constructors

        /// <summary>
        /// The input must hold at least one result: an empty sequence makes the index below throw.
        /// For counts 3 and 5 with a first name of A, the result is named A with a Count of 8.
        /// </summary>
        public DashboardAggregateResultViewModel(IEnumerable<IDashboardSmartSearchResult> results)
        {
            // Materializing once means the input is enumerated a single time for both the index
            // and the sum.
            var resultsList = results.ToList();
            this.Name = resultsList[0].Name;
            this.Color = resultsList[0].Color;
            this.Count = resultsList.Sum(x => x.Count);
        }

        #endregion

        #region Properties

        public string Name { get; private set; }

        public string Color { get; private set; }

        public int Count { get; private set; }

        public double Percent
        {
            get => this._Percent;
            set => this.SetValue(ref this._Percent, value);
        }

        public double StartAngle
        {
            get => this._StartAngle;
            set => this.SetValue(ref this._StartAngle, value);
        }

        public double EndAngle
        {
            get => this._EndAngle;
            set => this.SetValue(ref this._EndAngle, value);
        }

        #endregion
    }
}
