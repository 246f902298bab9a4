#include "tool.h"

int tool_legacy(void)
{
    return 0;
}
