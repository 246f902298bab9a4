#include "tool.h"

int main()
{
    return tool_run();
}
