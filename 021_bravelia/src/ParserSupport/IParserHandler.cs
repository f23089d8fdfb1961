/*
 * Declares a contract for handlers that receive an A2LParser to act on.
 */
namespace ParserSupport {
    internal interface IParserHandler {
        void handle(global::bravelia.ASAP2.A2LParser p0);
    }
}
