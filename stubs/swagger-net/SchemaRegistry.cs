// Stands in for Swagger.Net: turns .NET types into Swagger schemas, complex types into shared definitions.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Serialization;

namespace Swagger.Net
{
    public class SchemaRegistry
    {
        private readonly IContractResolver _resolver;
        private readonly Dictionary<Type, string> _names = new Dictionary<Type, string>();

        /// <summary>
        /// Takes only the serializer settings, unlike the library, whose registry also takes custom
        /// type mappings, schema filters and schema-id options.
        /// </summary>
        public SchemaRegistry(JsonSerializerSettings settings)
        {
            _resolver = (settings != null ? settings.ContractResolver : null) ?? new DefaultContractResolver();
            Definitions = new SortedDictionary<string, Schema>();
        }

        public IDictionary<string, Schema> Definitions { get; private set; }

        public Schema GetOrRegister(Type type)
        {
            Schema simple = SimpleSchema(type);
            if (simple != null) return simple;

            string name;
            if (!_names.TryGetValue(type, out name))
            {
                name = FriendlyName(type);
                // When two types share a friendly name, this stub falls back to the later type's
                // full name. The library instead throws an InvalidOperationException about
                // conflicting schemaIds, unless full type names are switched on for schema ids.
                if (_names.ContainsValue(name)) name = type.FullName;
                _names[type] = name;
                var schema = new Schema { type = "object", properties = new Dictionary<string, Schema>() };
                Definitions[name] = schema;
                var contract = _resolver.ResolveContract(type) as JsonObjectContract;
                if (contract != null)
                    foreach (JsonProperty p in contract.Properties.Where(p => !p.Ignored))
                        schema.properties[p.PropertyName] = GetOrRegister(p.PropertyType);
            }
            return new Schema { @ref = "#/definitions/" + name };
        }

        /// <summary>A schema for primitives, enums, collections and dictionaries; null for complex types.</summary>
        internal Schema SimpleSchema(Type type)
        {
            type = Nullable.GetUnderlyingType(type) ?? type;
            if (type.IsEnum)
                return new Schema { type = "integer", format = "int32", @enum = Enum.GetValues(type).Cast<object>().Select(v => (object)Convert.ToInt64(v)).ToList() };
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Boolean: return new Schema { type = "boolean" };
                case TypeCode.Byte: case TypeCode.SByte: case TypeCode.Int16: case TypeCode.UInt16: case TypeCode.Int32: case TypeCode.UInt32:
                    return new Schema { type = "integer", format = "int32" };
                case TypeCode.Int64: case TypeCode.UInt64: return new Schema { type = "integer", format = "int64" };
                case TypeCode.Single: return new Schema { type = "number", format = "float" };
                case TypeCode.Double: case TypeCode.Decimal: return new Schema { type = "number", format = "double" };
                case TypeCode.Char: case TypeCode.String: return new Schema { type = "string" };
                case TypeCode.DateTime: return new Schema { type = "string", format = "date-time" };
            }
            if (type == typeof(DateTimeOffset)) return new Schema { type = "string", format = "date-time" };
            if (type == typeof(Guid)) return new Schema { type = "string", format = "uuid" };
            if (type == typeof(TimeSpan) || type == typeof(Uri)) return new Schema { type = "string" };
            if (type == typeof(byte[])) return new Schema { type = "string", format = "byte" };
            if (type == typeof(object) || typeof(Newtonsoft.Json.Linq.JToken).IsAssignableFrom(type)
                || typeof(System.Net.Http.HttpResponseMessage).IsAssignableFrom(type)
                || typeof(System.Web.Http.IHttpActionResult).IsAssignableFrom(type))
                return new Schema { type = "object" };
            var dict = type.GetInterfaces().Concat(new[] { type })
                .FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IDictionary<,>));
            if (dict != null) return new Schema { type = "object", additionalProperties = GetOrRegister(dict.GetGenericArguments()[1]) };
            if (typeof(IDictionary).IsAssignableFrom(type)) return new Schema { type = "object" };
            if (type.IsArray) return new Schema { type = "array", items = GetOrRegister(type.GetElementType()) };
            var seq = type.GetInterfaces().Concat(new[] { type })
                .FirstOrDefault(i => i.IsGenericType && i.GetGenericTypeDefinition() == typeof(IEnumerable<>));
            if (seq != null) return new Schema { type = "array", items = GetOrRegister(seq.GetGenericArguments()[0]) };
            if (typeof(IEnumerable).IsAssignableFrom(type)) return new Schema { type = "array", items = new Schema { type = "object" } };
            return null;
        }

        private static string FriendlyName(Type type)
        {
            if (!type.IsGenericType) return type.Name;
            return type.Name.Substring(0, type.Name.IndexOf('`')) + "[" + string.Join(",", type.GetGenericArguments().Select(FriendlyName)) + "]";
        }
    }
}
