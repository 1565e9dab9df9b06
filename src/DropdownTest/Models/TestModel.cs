/*
 * Row shape that HomeController stores in the session, with every property nullable; both
 * subclasses add no members.
 */
using System.Web;

namespace DropDownTest.Models
{
    public class TestModel
    {
        public long? LongId { get; set; }
        public long? LongProperty { get; set; }
        public int? IntProperty { get; set; }
        public string StringProperty { get; set; }
    }

    public class DropDownListTestModel : TestModel
    {

    }

    public class ComboBoxTestModel : TestModel
    {

    }
}
