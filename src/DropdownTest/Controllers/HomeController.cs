/*
 * Serves the site pages and the JSON endpoints behind a Kendo grid whose rows are kept in a
 * per-user session list under the key "TestModels". The read endpoint creates that list on first
 * use and returns it shaped by the grid's DataSourceRequest. The create and update endpoints also
 * create the list if it is missing, then add to it or edit it in place. Each of them echoes the
 * posted model back together with the ModelState errors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Mvc;
using Kendo.Mvc.Extensions;
using Kendo.Mvc.UI;
using DropDownTest.Models;

namespace DropDownTest.Controllers
{
    public class HomeController : Controller
    {
        public ActionResult Index()
        {
            ViewBag.Message = "Welcome to ASP.NET MVC!";

            // Ten options, with values "0" to "9" as strings and English words as text, handed to
            // the view through ViewBag.Numbers.
            ViewBag.Numbers = new List<SelectListItem>() { new SelectListItem() { Value = "0", Text = "Zero" },
                                                           new SelectListItem() { Value = "1", Text = "One" },
                                                           new SelectListItem() { Value = "2", Text = "Two" },
                                                           new SelectListItem() { Value = "3", Text = "Three" },
                                                           new SelectListItem() { Value = "4", Text = "Four" },
                                                           new SelectListItem() { Value = "5", Text = "Five" },
                                                           new SelectListItem() { Value = "6", Text = "Six" },
                                                           new SelectListItem() { Value = "7", Text = "Seven" },
                                                           new SelectListItem() { Value = "8", Text = "Eight" },
                                                           new SelectListItem() { Value = "9", Text = "Nine" }
                                                         };

            return View();
        }

        public ActionResult About()
        {
            ViewBag.Message = "Your app description page.";

            return View();
        }

        public ActionResult Contact()
        {
            ViewBag.Message = "Your contact page.";

            return View();
        }

        public ActionResult _ReadTestModels([DataSourceRequest]DataSourceRequest request)
        {
            // Rows live only in this user's session; creating an empty list here keeps the cast
            // below from yielding null.
            if (Session["TestModels"] == null)
            {
                Session["TestModels"] = new List<TestModel>
                {
                };
            }

            // ToDataSourceResult applies the request's paging, sorting, filtering and grouping to
            // the in-memory list.
            return Json((Session["TestModels"] as List<TestModel>).ToDataSourceResult(request));
        }

        [HttpPost]
        public ActionResult _CreateTestModel([DataSourceRequest]DataSourceRequest request, TestModel testModel)
        {
            // An invalid model is not stored but is still echoed below with its errors.
            if (ModelState.IsValid)
            {
                if (Session["TestModels"] == null)
                {
                    Session["TestModels"] = new List<TestModel>();
                }

                // The new id is the current count plus one: an empty list gives 1, and a list of
                // three rows gives 4.
                testModel.LongId = (Session["TestModels"] as List<TestModel>).Count + 1; 
                (Session["TestModels"] as List<TestModel>).Add(testModel);
            }
 
            // Returns a one-row result so the grid picks up the assigned LongId, with the
            // ModelState errors included.
            return Json(new List<TestModel> { testModel }.ToDataSourceResult(request, ModelState));
        }

        [HttpPost]
        public ActionResult _UpdateTestModel([DataSourceRequest]DataSourceRequest request, TestModel testModel)
        {
            if (ModelState.IsValid)
            {
                if (Session["TestModels"] == null)
                {
                    Session["TestModels"] = new List<TestModel>();
                }

                // Rows are matched on LongId; if no row matches, nothing is changed, but the
                // posted model is still echoed.
                var tm = (Session["TestModels"] as List<TestModel>).FirstOrDefault(t => t.LongId == testModel.LongId);
                if (tm != null)
                {
                    // Only these two properties are copied, so the stored row keeps its old
                    // StringProperty.
                    tm.LongProperty = testModel.LongProperty;
                    tm.IntProperty = testModel.IntProperty;
                }
            }
 
            return Json(new List<TestModel> { testModel }.ToDataSourceResult(request, ModelState));
        }
    }
}
