/*
 * Checks Telerik's VirtualQueryableCollectionView over an ordered in-memory query of 100 rows.
 * Paging in loads of 40 yields every row in order. A column filter edited while notifications are
 * suspended applies once on resume, with one reset, and honours case sensitivity.
 */
using System.Collections.Specialized;
using System.Linq;
using Telerik.Windows.Data;
using Xunit;

namespace Cimiratkitolto.Tests.Telerik
{
    // The partner address lists (PartnerAdatokManager.Cimadatok2) page an ordered query by 40; the e-mail list filters its
    // type column with a case-sensitive IsEqualTo while notifications are suspended (ucEmailNagy).
    public class VirtualQueryableCollectionViewTests
    {
        public class Sor
        {
            public int Id { get; set; }
            public string Tipus { get; set; }
        }

        private static VirtualQueryableCollectionView View()
        {
            // Ids run from 0 to 99, every tenth row (0, 10, and so on up to 90) is EFJ, and the
            // rest are Cimirat.
            IQueryable<Sor> query = Enumerable.Range(0, 100)
                .Select(i => new Sor { Id = i, Tipus = i % 10 == 0 ? "EFJ" : "Cimirat" })
                .AsQueryable().OrderBy(s => s.Id);
            return new VirtualQueryableCollectionView(query) { LoadSize = 40 };
        }

        [Fact]
        public void ReadsEveryRowInOrderAcrossPages()
        {
            VirtualQueryableCollectionView view = View();

            Assert.Equal(100, view.Count);
            // With loads of 40, index 45 falls in the second load, which covers 40 to 79.
            Assert.Equal(45, ((Sor)view[45]).Id);
            Assert.Equal(Enumerable.Range(0, 100), view.Cast<Sor>().Select(s => s.Id));
        }

        [Fact]
        public void ColumnFilterAppliesOnResumeAndHonoursCase()
        {
            VirtualQueryableCollectionView view = View();
            int resets = 0;
            view.CollectionChanged += (s, e) => resets += e.Action == NotifyCollectionChangedAction.Reset ? 1 : 0;
            var filter = new ColumnFilterDescriptor("Tipus");
            view.FilterDescriptors.Add(filter);
            // Adding the descriptor may reset the view, so the counter restarts here and only the
            // filter edits are counted.
            resets = 0;

            filter.SuspendNotifications();
            filter.FieldFilter.Filter1.Operator = FilterOperator.IsEqualTo;
            filter.FieldFilter.Filter1.Value = "efj";
            filter.FieldFilter.Filter1.IsCaseSensitive = true;
            Assert.Equal(0, resets);
            filter.ResumeNotifications();

            Assert.Equal(1, resets);
            // Case-sensitive efj does not match EFJ, so no rows are left.
            Assert.Empty(view);

            // With notifications on, this change reapplies the filter at once and the ten EFJ rows
            // match.
            filter.FieldFilter.Filter1.IsCaseSensitive = false;
            Assert.Equal(new[] { 0, 10, 20, 30, 40, 50, 60, 70, 80, 90 }, view.Cast<Sor>().Select(s => s.Id));

            filter.Clear();
            Assert.Equal(100, view.Count);
        }
    }
}
