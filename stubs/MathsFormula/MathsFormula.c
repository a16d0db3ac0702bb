/* Stand-in for MathsFormula.dll, the native formula parser that Formula_Parser.vb declares.
   It turns a formula of numbers, parentheses and the operators + - * / ^ into statements, one
   per operation: arg1 and arg2 are a number or "ResultK" of an earlier statement K, oper is the
   symbol, funct is empty and res is "ResultN". ^ binds above * and /, which bind above + and -,
   each level left to right. A formula that is one number gives one statement without oper.
   Mono loads it from the program's folder under the exact name MathsFormula.dll. */
#include <ctype.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

#define MAX_STATEMENTS 256
#define MAX_FIELD 64

typedef struct {
    char arg1[MAX_FIELD];
    char arg2[MAX_FIELD];
    char oper[2];
} Statement;

static char *formula_text = NULL;
static const char *cursor;
static Statement statements[MAX_STATEMENTS];
static int statement_count = 0;
static int syntax_error;

static void skip_spaces(void)
{
    while (*cursor == ' ' || *cursor == '\t')
        cursor++;
}

/* Each operand is returned as the text a statement carries: a number or "ResultK". */
static void parse_expression(char *operand);

static void parse_factor(char *operand)
{
    skip_spaces();
    if (*cursor == '(') {
        cursor++;
        parse_expression(operand);
        skip_spaces();
        if (*cursor == ')')
            cursor++;
        else
            syntax_error = 1;
        return;
    }
    const char *start = cursor;
    if (*cursor == '-')
        cursor++;
    const char *digits = cursor;
    while (isdigit((unsigned char)*cursor) || *cursor == '.')
        cursor++;
    if (cursor == digits || cursor - start >= MAX_FIELD) {
        syntax_error = 1;
        operand[0] = '\0';
        return;
    }
    memcpy(operand, start, cursor - start);
    operand[cursor - start] = '\0';
}

static void add_statement(char *left, const char *right, char oper)
{
    if (statement_count >= MAX_STATEMENTS) {
        syntax_error = 1;
        return;
    }
    Statement *s = &statements[statement_count];
    strcpy(s->arg1, left);
    strcpy(s->arg2, right);
    s->oper[0] = oper;
    s->oper[1] = '\0';
    snprintf(left, MAX_FIELD, "Result%d", statement_count);
    statement_count++;
}

static void parse_level(char *operand, int level)
{
    static const char *operators[] = { "+-", "*/", "^" };
    char right[MAX_FIELD];

    if (level == 2)
        parse_factor(operand);
    else
        parse_level(operand, level + 1);
    for (;;) {
        skip_spaces();
        if (syntax_error || *cursor == '\0' || !strchr(operators[level], *cursor))
            return;
        char oper = *cursor++;
        if (level == 2)
            parse_factor(right);
        else
            parse_level(right, level + 1);
        add_statement(operand, right, oper);
    }
}

static void parse_expression(char *operand)
{
    parse_level(operand, 0);
}

static int parse_formula(void)
{
    char operand[MAX_FIELD];

    statement_count = 0;
    syntax_error = 0;
    if (formula_text == NULL)
        return 0;
    cursor = formula_text;
    parse_expression(operand);
    skip_spaces();
    if (syntax_error || *cursor != '\0') {
        statement_count = 0;
        return 0;
    }
    if (statement_count == 0) {
        strcpy(statements[0].arg1, operand);
        statements[0].arg2[0] = '\0';
        statements[0].oper[0] = '\0';
        statement_count = 1;
    }
    return 1;
}

int FormulaParserLib_SetFormula(const char *formula)
{
    free(formula_text);
    formula_text = strdup(formula ? formula : "");
    statement_count = 0;
    return 1;
}

int FormulaParserLib_IsValid(const char *text)
{
    (void)text;
    return parse_formula();
}

int FormulaParserLib_Parse(void)
{
    return parse_formula();
}

int FormulaParserLib_GetStatementNumber(int *num)
{
    *num = statement_count;
    return 1;
}

/* Every field is written as NUL-terminated text into the caller's buffer. */
int FormulaParserLib_GetStatement(int num, char *arg1, char *arg2, char *oper, char *funct, char *res)
{
    if (num < 0 || num >= statement_count)
        return 0;
    strcpy(arg1, statements[num].arg1);
    strcpy(arg2, statements[num].arg2);
    strcpy(oper, statements[num].oper);
    funct[0] = '\0';
    sprintf(res, "Result%d", num);
    return 1;
}
