// Stand-in for the Kendo library's server side (Kendo.Mvc), which no registry serves: only the members
// that HomeController calls. It binds what a grid posts, then filters, sorts and pages a list.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;
using System.Web.Mvc;

namespace Kendo.Mvc.UI
{
    // Sorts and Filters as posted, such as "LongId-desc~StringProperty-asc" and "StringProperty~eq~'b'~and~IntProperty~gt~2".
    public class DataSourceRequest
    {
        public int Page { get; set; }
        public int PageSize { get; set; }
        /// <summary>
        /// Sorts and Filters are raw strings in this stub, parsed later by ToDataSourceResult. In
        /// Kendo.Mvc the binder turns them into lists of sort and filter descriptors, and the
        /// request also carries Groups and Aggregates, which this stub leaves out.
        /// </summary>
        public string Sorts { get; set; }
        public string Filters { get; set; }
    }

    public class DataSourceRequestAttribute : CustomModelBinderAttribute, IModelBinder
    {
        public override IModelBinder GetBinder()
        {
            return this;
        }

        public object BindModel(ControllerContext controllerContext, ModelBindingContext bindingContext)
        {
            Func<string, string> posted = key => bindingContext.ValueProvider.GetValue(key)?.AttemptedValue;
            int.TryParse(posted("page"), out var page);
            int.TryParse(posted("pageSize"), out var pageSize);
            return new DataSourceRequest { Page = page, PageSize = pageSize, Sorts = posted("sort"), Filters = posted("filter") };
        }
    }

    /// <summary>
    /// Kendo.Mvc's result also has AggregateResults, which this stub leaves out.
    /// </summary>
    public class DataSourceResult
    {
        public IEnumerable Data { get; set; }
        public int Total { get; set; }
        public object Errors { get; set; }
    }
}

namespace Kendo.Mvc.Extensions
{
    using Kendo.Mvc.UI;

    public static class QueryableExtensions
    {
        // Filters, then sorts, then pages; Total counts the records before paging.
        public static DataSourceResult ToDataSourceResult<T>(this IEnumerable<T> data, DataSourceRequest request)
        {
            var items = string.IsNullOrEmpty(request.Filters) ? data : data.Where(Filter<T>(request.Filters));
            IOrderedEnumerable<T> sorted = null;
            foreach (var sort in (request.Sorts ?? "").Split(new[] { '~' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var parts = sort.Split('-');
                var property = typeof(T).GetProperty(parts[0]);
                Func<T, object> key = item => property.GetValue(item);
                var descending = parts.Length > 1 && parts[1] == "desc";
                sorted = sorted == null
                    ? (descending ? items.OrderByDescending(key) : items.OrderBy(key))
                    : (descending ? sorted.ThenByDescending(key) : sorted.ThenBy(key));
            }
            var list = (sorted ?? items).ToList();
            var page = request.PageSize > 0 ? list.Skip((Math.Max(request.Page, 1) - 1) * request.PageSize).Take(request.PageSize) : list;
            return new DataSourceResult { Data = page.ToList(), Total = list.Count };
        }

        // As above; Errors holds the model state's messages by field when it is invalid.
        public static DataSourceResult ToDataSourceResult<T>(this IEnumerable<T> data, DataSourceRequest request, ModelStateDictionary modelState)
        {
            var result = data.ToDataSourceResult(request);
            if (!modelState.IsValid)
            {
                result.Errors = modelState.Where(entry => entry.Value.Errors.Count > 0).ToDictionary(
                    entry => entry.Key,
                    entry => new { errors = entry.Value.Errors.Select(error => error.ErrorMessage).ToArray() });
            }
            return result;
        }

        static Func<T, bool> Filter<T>(string filter)
        {
            var tokens = Regex.Matches(filter, "'(?:[^']|'')*'|[()]|[^~()]+").Cast<Match>().Select(match => match.Value).ToList();
            var position = 0;
            return Expression<T>(tokens, ref position);
        }

        // expression: term, then "and" or "or" and a term, read left to right; term: "(" expression ")" or member~operator~value.
        static Func<T, bool> Expression<T>(List<string> tokens, ref int position)
        {
            var result = Term<T>(tokens, ref position);
            while (position < tokens.Count && tokens[position] != ")")
            {
                var or = tokens[position++] == "or";
                Func<T, bool> left = result, right = Term<T>(tokens, ref position);
                result = item => or ? left(item) || right(item) : left(item) && right(item);
            }
            return result;
        }

        static Func<T, bool> Term<T>(List<string> tokens, ref int position)
        {
            if (tokens[position] == "(")
            {
                position++;
                var inner = Expression<T>(tokens, ref position);
                position++;
                return inner;
            }
            var property = typeof(T).GetProperty(tokens[position]);
            var type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
            string op = tokens[position + 1], text = tokens[position + 2];
            position += 3;
            var value = text == "null" ? null : Convert.ChangeType(text.StartsWith("'") ? text.Substring(1, text.Length - 2).Replace("''", "'") : text, type, CultureInfo.InvariantCulture);
            return item => Matches(op, property.GetValue(item), value);
        }

        static bool Matches(string op, object actual, object value)
        {
            var order = Comparer<object>.Default.Compare(actual, value);
            switch (op)
            {
                case "eq": return order == 0;
                case "neq": return order != 0;
                case "lt": return order < 0;
                case "lte": return order <= 0;
                case "gt": return order > 0;
                case "gte": return order >= 0;
                case "contains": return actual != null && actual.ToString().Contains(Convert.ToString(value, CultureInfo.InvariantCulture));
            }
            // Only these six comparisons and contains are known here; any other operator throws.
            // Kendo.Mvc also accepts others, such as startswith, endswith and doesnotcontain.
            throw new ArgumentException("Unknown filter operator: " + op);
        }
    }
}
